' Provides a Windows Forms settings window for a spam filter, reading its configuration from a
' machine-wide registry key and a COM spam client object and writing it back. The constructor
' calls LoadSettings, which initializes the client with the rules path, fills the rule list view
' and four address list boxes, then reads action, statistics and system values from the registry.
' Rule edits are not sent at once: they pile up in four ArrayLists that SaveRules replays. OK and
' Apply both run SaveChanges, which writes client settings, registry values and system options,
' then restarts the COM+ application.
Imports Microsoft.Win32
Imports interop.spamc
Imports System.IO

Public Class ConfigForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' attach_report codes: 0 never attaches, 1 attaches to spam, 2 always attaches.
    ''' LoadActionSettings and SaveActionSettings use the same codes.
    ''' </summary>
    Private Const DEFAULT_ATTACH_REPORT As Integer = 0
    Private Const DEFAULT_REWRITE_SUBJECT As Integer = 0
    Private Const DEFAULT_SUBJECT_TAG As String = "***SPAM***"
    Private Const DEFAULT_SPAM_LEVEL_STARS As Integer = 0
    Private Const DEFAULT_SPAM_LEVEL_CHAR As String = "*"

    ''' <summary>
    ''' move_to_user serves as both flag and threshold. 0 means off and any other number is the
    ''' score threshold. When the value is absent, 5 both checks the box and sets the threshold.
    ''' </summary>
    Private Const DEFAULT_MOVE_TO_USER_LEVEL As Integer = 5
    Private Const DEFAULT_MOVE_TO_USER_ACTIVE As Integer = 5
    ''' <summary>
    ''' Fills the system threshold box whenever the system junk option is off, so the box never
    ''' shows a stale value.
    ''' </summary>
    Private Const DEFAULT_MOVE_TO_SYSTEM_LEVEL As Integer = 15
    ''' <summary>
    ''' move_to_system falls back to 0, which leaves the system junk box unchecked.
    ''' SaveActionSettings deletes the value when the option is off, so a missing value means off.
    ''' </summary>
    Private Const DEFAULT_MOVE_TO_SYSTEM_ACTIVE As Integer = 0
    Private Const DEFAULT_SYSTEM_JUNK_FOLDER As String = "Junk Mail"


    ''' <summary>
    ''' Zero starting values for the five counters. SetStatLabels uses them when a value is missing,
    ''' and ResetStatsButton_Click writes them back.
    ''' </summary>
    Private Const DEFAULT_SPAMS_FOUND_STAT As Integer = 0
    Private Const DEFAULT_MAILS_PROCESSED_STAT As Integer = 0
    Private Const DEFAULT_SUBJECTS_CHANGED_STAT As Integer = 0
    Private Const DEFAULT_MOVED_TO_SYSTEM_STAT As Integer = 0
    Private Const DEFAULT_MOVED_TO_USER_STAT As Integer = 0

    ''' <summary>
    ''' Used whenever the registry has no RulesPath value, both at load time and by Restore
    ''' Defaults.
    ''' </summary>
    Private Const DEFAULT_RULES_PATH As String = "C:\Program Files\Network Associates\SpamKiller ESB\rules"

    ''' <summary>
    ''' Read from the registry in LoadActionSettings, changed only through
    ''' ChangeSystemJunkButton_Click, and written back in SaveActionSettings.
    ''' </summary>
    Private SystemJunkFolder As String


    ''' <summary>
    ''' Entry point: runs the message loop until the settings form closes.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New ConfigForm)
    End Sub

    ''' <summary>
    ''' Form-level spam client. LoadConfigFromSpamd initializes it, and every save path (rules,
    ''' lists, preferences) goes through it.
    ''' </summary>
    Dim spamc As SpamClient = New SpamClientClass
    ' the registry key that holds everything
    Dim RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Network Associates").OpenSubKey("SpamKiller ESB", True)

    ''' <summary>
    ''' Pending rule changes, replayed by SaveRules. enabledRules and disabledRules hold rule names
    ''' as strings; deletedRules and changedRules hold SpamRule objects. Apply and Restore Defaults
    ''' clear all four.
    ''' </summary>
    Dim enabledRules As New ArrayList
    Dim disabledRules As New ArrayList
    Dim deletedRules As New ArrayList
    Dim changedRules As New ArrayList

    ''' <summary>
    ''' InitializeComponent must run before LoadSettings, because loading writes into the
    ''' designer-created controls.
    ''' </summary>
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "ZenleRen SpamKiller 2.0 Settings"
        LoadSettings()
        ' Loading sets checkboxes, thresholds and text boxes, which raises the events bound to
        ' UIChanged and enables Apply. Disabling it here makes the form start with no unsaved
        ' changes.
        ApplyButton.Enabled = False
    End Sub

    ''' <summary>
    ''' These CheckedChanged handlers keep dependent controls enabled only while their checkbox is
    ''' ticked. They also run when LoadActionSettings sets Checked to a different value.
    ''' </summary>
    Private Sub RewriteSubjectCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RewriteSubjectCheckbox.CheckedChanged
        SubjectPrefix.Enabled = RewriteSubjectCheckbox.Checked
    End Sub

    Private Sub SpamLevelStarsCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpamLevelStarsCheckbox.CheckedChanged
        SpamLevelChar.Enabled = SpamLevelStarsCheckbox.Checked
    End Sub

    Private Sub UserJunkCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserJunkCheckbox.CheckedChanged
        UserJunkThreshold.Enabled = UserJunkCheckbox.Checked
        UserJunkLabel.Enabled = UserJunkCheckbox.Checked
    End Sub
    Private Sub SystemJunkCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SystemJunkCheckbox.CheckedChanged
        SystemJunkThreshold.Enabled = SystemJunkCheckbox.Checked
        SystemJunkLabel.Enabled = SystemJunkCheckbox.Checked
        ChangeSystemJunkButton.Enabled = SystemJunkCheckbox.Checked
    End Sub
    Private Sub ChangeSystemJunkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeSystemJunkButton.Click
        Dim Answer As Object = InputBox("Please Enter the name of the System Junk Mail folder, (the System Junk Mail folder is created in the Exchange Public Folder root directory", "System Junk folder Location", SystemJunkFolder)
        ' InputBox returns an empty string when the user cancels or clears the box, so either way
        ' the previous folder name is kept.
        If Answer <> "" Then SystemJunkFolder = Answer
    End Sub


    ''' <summary>
    ''' Shared add pattern: the text is trimmed, rejected if a space remains, and ignored if empty.
    ''' A non-empty add also re-enables the Edit and Remove buttons that the loaders turn off for an
    ''' empty list.
    ''' </summary>
    Private Sub WhitelistFromAddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListFromAddButton.Click
        Dim dialog As New ListAddEditForm
        dialog.Text = "Add New Whitelist From Address"
        dialog.ShowDialog()
        Dim tmpstring As String = Trim(dialog.Address.Text)

        ' After Trim, any space left must be inside the text. For example, "a b@x" is rejected,
        ' while " a@x " passes with its outer spaces trimmed.
        If tmpstring.IndexOf(" ") >= 0 Then
            MsgBox("Invalid email address.", MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        End If

        ' An empty result, whether from a blank box or a closed dialog, adds nothing and leaves
        ' the buttons as they were.
        If tmpstring <> "" Then
            WhiteListFromList.Items.Add(dialog.Address.Text)
            WhiteListFromEditButton.Enabled = True
            WhiteListFromRemoveButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the From list, applied to the To whitelist and its buttons.
    ''' </summary>
    Private Sub WhitelistToAddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListToAddButton.Click
        Dim dialog As New ListAddEditForm
        Dim tmpstring As String
        dialog.Text = "Add New Whitelist To Address"
        dialog.ShowDialog()
        tmpstring = Trim(dialog.Address.Text)

        If tmpstring.IndexOf(" ") >= 0 Then
            MsgBox("Invalid email address.", MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        End If


        If tmpstring <> "" Then
            WhiteListToList.Items.Add(dialog.Address.Text)
            WhiteListToEditButton.Enabled = True
            WhiteListToRemoveButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Edit prefills the dialog with the selected entry and replaces it by removing and re-adding,
    ''' so the edited entry moves to the end of the list. An empty result leaves the entry
    ''' unchanged. No space check is done here.
    ''' </summary>
    Private Sub WhitelistFromEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListFromEditButton.Click
        Dim dialog As New ListAddEditForm
        dialog.Text = "Edit Whitelist From Address"
        dialog.Address.Text = WhiteListFromList.SelectedItem
        dialog.ShowDialog()
        If dialog.Address.Text <> "" Then
            WhiteListFromList.Items.Remove(WhiteListFromList.SelectedItem)
            WhiteListFromList.Items.Add(dialog.Address.Text)
        End If
    End Sub

    Private Sub WhitelistToEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListToEditButton.Click
        Dim dialog As New ListAddEditForm
        dialog.Text = "Edit Whitelist To Address"
        dialog.Address.Text = WhiteListToList.SelectedItem
        dialog.ShowDialog()
        If dialog.Address.Text <> "" Then
            WhiteListToList.Items.Remove(WhiteListToList.SelectedItem)
            WhiteListToList.Items.Add(dialog.Address.Text)
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected entry only after a Yes answer. Once the list is empty, Edit and Remove
    ''' are disabled, because they act on a selected item.
    ''' </summary>
    Private Sub WhitelistFromRemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListFromRemoveButton.Click
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Remove") = MsgBoxResult.Yes Then
            WhiteListFromList.Items.Remove(WhiteListFromList.SelectedItem)
            If WhiteListFromList.Items.Count = 0 Then
                WhiteListFromEditButton.Enabled = False
                WhiteListFromRemoveButton.Enabled = False
            End If
        End If
    End Sub

    Private Sub WhitelistToRemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhiteListToRemoveButton.Click
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Remove") = MsgBoxResult.Yes Then
            WhiteListToList.Items.Remove(WhiteListToList.SelectedItem)
            If WhiteListToList.Items.Count = 0 Then
                WhiteListToEditButton.Enabled = False
                WhiteListToRemoveButton.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same add flow as the whitelist handlers, applied to the From blacklist.
    ''' </summary>
    Private Sub BlackListFromAddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListFromAddButton.Click
        Dim dialog As New ListAddEditForm
        Dim tmpstring As String
        dialog.Text = "Add New Blacklist From Address"
        dialog.ShowDialog()

        tmpstring = Trim(dialog.Address.Text)

        If tmpstring.IndexOf(" ") >= 0 Then
            MsgBox("Invalid email address.", MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        End If

        If tmpstring <> "" Then
            BlackListFromList.Items.Add(dialog.Address.Text)
            BlackListFromEditButton.Enabled = True
            BlackListFromRemoveButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same add flow, applied to the To blacklist.
    ''' </summary>
    Private Sub BlacklistToAddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListToAddButton.Click
        Dim dialog As New ListAddEditForm
        Dim tmpstring As String

        dialog.Text = "Add New Blacklist To Address"
        dialog.ShowDialog()

        tmpstring = Trim(dialog.Address.Text)
        If tmpstring.IndexOf(" ") >= 0 Then
            MsgBox("Invalid email address.", MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        End If

        If tmpstring <> "" Then
            BlackListToList.Items.Add(dialog.Address.Text)
            BlackListToEditButton.Enabled = True
            BlackListToRemoveButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same replace-by-remove-and-add edit as the whitelists; the edited entry ends up last.
    ''' </summary>
    Private Sub BlackListFromEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListFromEditButton.Click
        Dim dialog As New ListAddEditForm
        dialog.Text = "Edit Blacklist From Address"
        dialog.Address.Text = BlackListFromList.SelectedItem
        dialog.ShowDialog()
        If dialog.Address.Text <> "" Then
            BlackListFromList.Items.Remove(BlackListFromList.SelectedItem)
            BlackListFromList.Items.Add(dialog.Address.Text)
        End If
    End Sub

    ''' <summary>
    ''' Same edit flow for the To blacklist; an empty result keeps the old entry.
    ''' </summary>
    Private Sub BlacklistToEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListToEditButton.Click
        Dim dialog As New ListAddEditForm
        dialog.Text = "Edit Blacklist To Address"
        dialog.Address.Text = BlackListToList.SelectedItem
        dialog.ShowDialog()
        If dialog.Address.Text <> "" Then
            BlackListToList.Items.Remove(BlackListToList.SelectedItem)
            BlackListToList.Items.Add(dialog.Address.Text)
        End If
    End Sub

    ''' <summary>
    ''' Confirmed removal; the buttons are disabled when the last entry goes.
    ''' </summary>
    Private Sub BlackListFromRemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListFromRemoveButton.Click
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Remove") = MsgBoxResult.Yes Then

            BlackListFromList.Items.Remove(BlackListFromList.SelectedItem)
            If BlackListFromList.Items.Count = 0 Then
                BlackListFromEditButton.Enabled = False
                BlackListFromRemoveButton.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Confirmed removal from the To blacklist; the buttons are disabled when the list becomes
    ''' empty.
    ''' </summary>
    Private Sub BlacklistToRemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlackListToRemoveButton.Click

        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Remove") = MsgBoxResult.Yes Then
            BlackListToList.Items.Remove(BlackListToList.SelectedItem)
            If BlackListToList.Items.Count = 0 Then
                BlackListToEditButton.Enabled = False
                BlackListToRemoveButton.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each loader clears its list box and refills it from the client's array. Buttons are only
    ''' disabled here when the array is empty and never enabled, so otherwise they keep whatever
    ''' state they had.
    ''' </summary>
    Private Sub LoadWhitelistFrom(ByRef list As Array)
        WhiteListFromList.Items.Clear()

        Dim entry As String
        For Each entry In list
            WhiteListFromList.Items.Add(entry)
        Next

        If WhiteListFromList.Items.Count = 0 Then
            WhiteListFromEditButton.Enabled = False
            WhiteListFromRemoveButton.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Fills the To whitelist the same way.
    ''' </summary>
    Private Sub LoadWhitelistTo(ByRef list As Array)
        WhiteListToList.Items.Clear()

        Dim entry As String
        For Each entry In list
            WhiteListToList.Items.Add(entry)
        Next

        If WhiteListToList.Items.Count = 0 Then
            WhiteListToEditButton.Enabled = False
            WhiteListToRemoveButton.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Fills the From blacklist the same way.
    ''' </summary>
    Private Sub LoadBlacklistFrom(ByRef list As Array)
        BlackListFromList.Items.Clear()

        Dim entry As String
        For Each entry In list
            BlackListFromList.Items.Add(entry)
        Next

        If BlackListFromList.Items.Count = 0 Then
            BlackListFromEditButton.Enabled = False
            BlackListFromRemoveButton.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Fills the To blacklist the same way.
    ''' </summary>
    Private Sub LoadBlacklistTo(ByRef list As Array)
        BlackListToList.Items.Clear()

        Dim entry As String
        For Each entry In list
            BlackListToList.Items.Add(entry)
        Next

        If BlackListToList.Items.Count = 0 Then
            BlackListToEditButton.Enabled = False
            BlackListToRemoveButton.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the list box into a new array. The bound is Count - 1, so three entries give
    ''' Thearray(2) with indexes 0 to 2. SaveConfigToSpamd calls clearList instead when the list is
    ''' empty, so these functions only run with at least one entry.
    ''' </summary>
    Private Function SaveWhitelistFrom() As Array
        Dim index As Integer
        Dim Thearray(WhiteListFromList.Items.Count - 1)
        For index = 0 To WhiteListFromList.Items.Count - 1
            Thearray(index) = WhiteListFromList.Items.Item(index)
        Next
        SaveWhitelistFrom = Thearray
    End Function

    ''' <summary>
    ''' Same copy for the To whitelist.
    ''' </summary>
    Private Function SaveWhitelistTo() As Array
        Dim index As Integer
        Dim Thearray(WhiteListToList.Items.Count - 1)
        For index = 0 To WhiteListToList.Items.Count - 1
            Thearray(index) = WhiteListToList.Items.Item(index)
        Next
        SaveWhitelistTo = Thearray
    End Function
    ''' <summary>
    ''' Same copy for the From blacklist.
    ''' </summary>
    Private Function SaveBlacklistFrom() As Array

        Dim index As Integer
        Dim Thearray(BlackListFromList.Items.Count - 1)
        For index = 0 To BlackListFromList.Items.Count - 1
            Thearray(index) = BlackListFromList.Items.Item(index)
        Next
        SaveBlacklistFrom = Thearray
    End Function
    ''' <summary>
    ''' Same copy for the To blacklist.
    ''' </summary>
    Private Function SaveBlacklistTo() As Array
        Dim index As Integer
        Dim Thearray(BlackListToList.Items.Count - 1)
        For index = 0 To BlackListToList.Items.Count - 1
            Thearray(index) = BlackListToList.Items.Item(index)
        Next
        SaveBlacklistTo = Thearray
    End Function


    ''' <summary>
    ''' Builds a sub-item with no owner; ListViewItem adopts it when given the array. Non-string
    ''' arguments such as the score are converted to String on the way in.
    ''' </summary>
    Private Function NewSubItem(ByRef text As String)
        Return New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, text)
    End Function


    ''' <summary>
    ''' Turns each SpamRule into one seven-column row and appends it. The list is not cleared here,
    ''' so callers that reload must clear RuleList first.
    ''' </summary>
    Private Sub LoadRules(ByRef rules As Array)

        ' The bar's maximum is the rule count and advances one step per rule. If any rule fails,
        ' the remaining rules are skipped, rows already added stay, and the box is closed in both
        ' cases.
        Dim box As New ProgressDialog
        With box
            .MessageLabel.Text = "Loading and parsing rules"
            .MyProgressBar.Minimum = 0
            .MyProgressBar.Maximum = rules.Length
            .MyProgressBar.Value = 0

            .Show()
        End With
        Dim type As String
        Try
            For Each rule As SpamRule In rules
                ' Derives the row's kind, which EditRuleButton_Click uses to lock fields. Any type
                ' containing "eval" (e.g. "head_evals") is eval, "fast_body_tests" is fastbody,
                ' and everything else is regex.
                If rule.type.IndexOf("eval") >= 0 Then
                    type = "eval"
                ElseIf rule.type = "fast_body_tests" Then
                    type = "fastbody"
                Else
                    type = "regex"
                End If
                ' Column layout used by every rule handler: 0 name, 1 description, 2 display type,
                ' 3 score, 4 kind, 5 rule text, 6 tflag.
                Dim items(6) As ListViewItem.ListViewSubItem

                items(0) = NewSubItem(rule.name)
                items(1) = NewSubItem(rule.desc)
                ' Column 2 holds the display form. For example, "head_evals" shows as "header
                ' eval", and StringtoRuleTest turns it back before a rule is saved or deleted.
                items(2) = NewSubItem(RuleTesttoString(rule.type))
                items(3) = NewSubItem(rule.score)
                items(4) = NewSubItem(type)
                items(5) = NewSubItem(rule.text)
                items(6) = NewSubItem(rule.tflag)
                Dim lvitem As New ListViewItem(items, -1)


                ' A tflag containing "disabled" gives an unchecked, gray row. Checked is set
                ' before the row is added to RuleList, so RuleList_ItemCheck does not record the
                ' initial state as a change.
                If InStr(rule.tflag, "disabled") > 0 Then
                    lvitem.Checked = False
                    lvitem.ForeColor = Color.Gray
                Else
                    lvitem.Checked = True
                End If

                RuleList.Items.Add(lvitem)
                ' Advances the bar by one per row, so it reaches Maximum after the last rule.
                box.MyProgressBar.Value = box.MyProgressBar.Value + 1

            Next
        Catch
            MsgBox("There was an error loading rules : " & Err.Description, MsgBoxStyle.OKOnly, "SpamKiller ESB")
        End Try

        box.Close()

    End Sub

    ''' <summary>
    ''' Only rows whose tflag column contains "set" may be removed. Rows added in this session get
    ''' "set" from AddRuleButton_Click. SelectedItems(0) depends on the button being enabled only
    ''' while a row is selected.
    ''' </summary>
    Private Sub RemoveRuleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveRuleButton.Click
        If InStr(RuleList.SelectedItems(0).SubItems(6).Text, "set") <= 0 Then
            MsgBox("You can only delete custom rules", MsgBoxStyle.OKOnly, "SpamKiller ESB")
        Else
            If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Remove") = MsgBoxResult.Yes Then
                ' The delete call needs only type and name. The type is converted back from the
                ' display text, e.g. "uri eval" becomes "uri_evals".
                Dim rule As New SpamRule
                With rule
                    .type = StringtoRuleTest(RuleList.SelectedItems(0).SubItems(2).Text)
                    .name = RuleList.SelectedItems(0).SubItems(0).Text
                End With
                deletedRules.Add(rule)
                ' A set still pending for the rule would write it back after the delete.
                For Each pending As SpamRule In changedRules.ToArray()
                    If pending.name = rule.name Then changedRules.Remove(pending)
                Next
                RuleList.Items.Remove(RuleList.SelectedItems.Item(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a row in the same seven-column layout, with kind "regex" and tflag "set" so the row can
    ''' later be edited or removed. It also queues a SpamRule in changedRules for SaveRules to send
    ''' with setRule.
    ''' </summary>
    Private Sub AddRuleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddRuleButton.Click

        Dim dialog As New RuleAddEditForm
        dialog.Text = "Add new rule"
        dialog.ShowDialog()

        If Not dialog.Cancelled Then
            Dim listitem As New ListViewItem
            With listitem
                .Text = dialog.RuleName.Text
                .SubItems.Add(dialog.RuleDescription.Text)
                ' Lower-casing matches the display strings StringtoRuleTest knows. For example,
                ' "Header" becomes "header", which maps to "head_tests"; unmatched text maps to
                ' "body_tests".
                .SubItems.Add(LCase(dialog.RuleClass.Text))
                .SubItems.Add(dialog.RuleScore.Text)
                .SubItems.Add("regex")
                .SubItems.Add(dialog.RuleDefinition.Text)
                .SubItems.Add("set")
                .Checked = True
            End With
            RuleList.Items.Add(listitem)

            Dim rule As New SpamRule

            With rule
                .name = dialog.RuleName.Text
                .desc = dialog.RuleDescription.Text
                .type = StringtoRuleTest(LCase(dialog.RuleClass.Text))
                .text = dialog.RuleDefinition.Text
                .score = dialog.RuleScore.Text
            End With
            changedRules.Add(rule)

        End If

    End Sub


    ''' <summary>
    ''' Edit and Remove act on SelectedItems(0), so they are enabled only while at least one row is
    ''' selected.
    ''' </summary>
    Private Sub RuleList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RuleList.SelectedIndexChanged

        If RuleList.SelectedIndices.Count > 0 Then
            EditRuleButton.Enabled = True
            RemoveRuleButton.Enabled = True
        Else
            EditRuleButton.Enabled = False
            RemoveRuleButton.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Only "set" rows are editable. The dialog is prefilled from the row's columns, and on save
    ''' the row is updated and a new SpamRule is queued in changedRules.
    ''' </summary>
    Private Sub EditRuleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditRuleButton.Click

        If InStr(RuleList.SelectedItems(0).SubItems(6).Text, "set") <= 0 Then
            MsgBox("You can only edit custom rules", MsgBoxStyle.OKOnly, "SpamKiller ESB")
        Else
            Dim dialog As New RuleAddEditForm
            Dim listitem As ListViewItem = RuleList.SelectedItems.Item(0)

            dialog.Text = "Edit rule"
            dialog.RuleName.Text = listitem.Text
            dialog.RuleName.Enabled = False
            dialog.RuleDescription.Text = listitem.SubItems(1).Text
            ' The first three letters of the display type choose the dialog's class index. For
            ' example, "header eval" gives "hea", which selects index 0. "fastbody" gives "fas",
            ' which matches no case, so the index stays at the dialog's default. Every display
            ' string has at least three characters, so Substring does not fail.
            Dim classtext As String = listitem.SubItems(2).Text.Substring(0, 3)
            'When Editing rulebase, make sure that when you call the edit rule form, rules that are eval rules or header rules already configged have
            'their respective boxes disabled (Both Regex and Eval rules), the editing choice when configged should only be to edit the description and
            'score, not the actual rule.

            Select Case classtext
                Case "hea"
                    dialog.RuleClass.SelectedIndex = 0
                Case "bod"
                    dialog.RuleClass.SelectedIndex = 1
                Case "uri"
                    dialog.RuleClass.SelectedIndex = 2
                Case "ful"
                    dialog.RuleClass.SelectedIndex = 3
                Case "raw"
                    dialog.RuleClass.SelectedIndex = 4
            End Select

            ' The score column text is converted implicitly to the numeric control's Value.
            dialog.RuleScore.Value = listitem.SubItems(3).Text
            ' For eval and fastbody rows, the definition and class controls are locked, so only
            ' description and score can change.
            If listitem.SubItems(4).Text = "eval" Then
                dialog.RuleDefinition.Text = listitem.SubItems(5).Text
                dialog.RuleDefinition.Enabled = False
                dialog.RuleClass.Enabled = False
            ElseIf listitem.SubItems(4).Text = "fastbody" Then
                dialog.RuleDefinition.Text = listitem.SubItems(5).Text
                dialog.RuleDefinition.Enabled = False
                dialog.RuleClass.Enabled = False
            Else
                dialog.RuleDefinition.Text = listitem.SubItems(5).Text
            End If

            dialog.ShowDialog()

            ' in that case the rule was saved, not cancelled
            If Not dialog.Cancelled Then

                ' Only a saved dialog updates the row. A cancelled one leaves the row and the
                ' pending lists unchanged.
                listitem.SubItems(1).Text = dialog.RuleDescription.Text
                ' Fastbody rows keep their column 2 text, since no class index was selected for
                ' them in the dialog.
                If listitem.SubItems(4).Text <> "fastbody" Then
                    listitem.SubItems(2).Text = LCase(dialog.RuleClass.Text)
                End If
                listitem.SubItems(3).Text = dialog.RuleScore.Value
                ' The dialog's class text has no eval suffix, so " eval" is appended again for
                ' eval rows. For example "header" becomes "header eval", which StringtoRuleTest
                ' maps to "head_evals". Eval rule text is not copied back because its definition
                ' box was disabled.
                If listitem.SubItems(4).Text = "eval" Then
                    listitem.SubItems(2).Text = listitem.SubItems(2).Text & " eval"
                Else
                    listitem.SubItems(5).Text = dialog.RuleDefinition.Text
                End If

                ' Builds the SpamRule from the row after it has been updated, so type and text
                ' reflect the eval and fastbody handling above. Each saved edit queues another
                ' entry, and SaveRules sends them in order.
                Dim rule As New SpamRule

                With rule
                    .name = listitem.SubItems(0).Text
                    .desc = listitem.SubItems(1).Text
                    .type = StringtoRuleTest(listitem.SubItems(2).Text)
                    .score = listitem.SubItems(3).Text
                    .text = listitem.SubItems(5).Text

                End With
                changedRules.Add(rule)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replays the pending changes in a fixed order: enables, then disables, then deletes, then
    ''' sets. Enable and disable pass only a name, delete passes type and name, and set passes the
    ''' whole SpamRule.
    ''' </summary>
    Private Sub SaveRules()

        For Each rule In enabledRules
            spamc.enableRule(rule)
        Next
        For Each rule In disabledRules
            spamc.disableRule(rule)
        Next
        For Each rule In deletedRules
            spamc.deleteRule(rule.type, rule.name)
        Next
        For Each rule In changedRules
            spamc.setRule(rule)
        Next
    End Sub

    ''' <summary>
    ''' Maps the client's test types to display text. An unrecognized type shows as "unknown", which
    ''' StringtoRuleTest later maps to "body_tests".
    ''' </summary>
    Private Function RuleTesttoString(ByVal test As String) As String
        Select Case test
            Case "body_tests"
                Return "body"
            Case "head_tests"
                Return "header"
            Case "uri_tests"
                Return "uri"
            Case "full_tests"
                Return "fullbody"
            Case "rawbody_tests"
                Return "rawbody"
            Case "fast_body_tests"
                Return "fastbody"
            Case "body_evals"
                Return "body eval"
            Case "head_evals"
                Return "header eval"
            Case "uri_evals"
                Return "uri eval"
            Case "full_evals"
                Return "fullbody eval"
            Case "rawbody_evals"
                Return "rawbody eval"
            Case Else
                Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' Inverse of RuleTesttoString. Any unknown text, including "unknown" and empty text, falls
    ''' back to "body_tests".
    ''' </summary>
    Private Function StringtoRuleTest(ByVal test As String) As String
        Select Case test
            Case "body"
                Return ("body_tests")
            Case "header"
                Return ("head_tests")
            Case "uri"
                Return ("uri_tests")
            Case "fullbody"
                Return ("full_tests")
            Case "rawbody"
                Return ("rawbody_tests")
            Case "fastbody"
                Return ("fast_body_tests")
            Case "body eval"
                Return ("body_evals")
            Case "header eval"
                Return ("head_evals")
            Case "uri eval"
                Return ("uri_evals")
            Case "fullbody eval"
                Return ("full_evals")
            Case "rawbody eval"
                Return ("rawbody_evals")
            Case Else
                Return ("body_tests")

        End Select
    End Function


    ''' <summary>
    ''' ItemCheck fires before the change takes effect, so e.CurrentValue is the old state: Checked
    ''' means the row is being unchecked. Each toggle moves the name to one list and removes it from
    ''' the other. For example, uncheck then check leaves the name only in enabledRules.
    ''' </summary>
    Private Sub RuleList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles RuleList.ItemCheck
        ' Enable and disable are keyed by rule name alone; the type is not used.
        Dim ruleName As String = RuleList.Items(e.Index).SubItems(0).Text
        If e.CurrentValue = CheckState.Checked Then
            disabledRules.Add(ruleName)
            enabledRules.Remove(ruleName)
            RuleList.Items(e.Index).ForeColor = Color.Gray

        Else
            enabledRules.Add(ruleName)
            disabledRules.Remove(ruleName)
            RuleList.Items(e.Index).ForeColor = Color.Black
        End If


    End Sub

    ''' <summary>
    ''' Takes effect immediately, not on Apply. After confirmation it deletes rules.cf in the rules
    ''' path, initializes a new client, reloads the rule list, and drops every pending rule change.
    ''' </summary>
    Private Sub RestoreRulesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreRulesButton.Click
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Restore Defaults") = MsgBoxResult.No Then
            Exit Sub
        End If
        Dim folder = RegKey.GetValue("RulesPath", DEFAULT_RULES_PATH)

        Try
            ' FileNotFoundException is ignored, so restoring works even when there is no rules.cf
            ' to remove. A permissions error stops the restore before anything is reloaded.
            Kill(folder & "\rules.cf")
        Catch ex As UnauthorizedAccessException
            MsgBox("Error removing rules.cf file, check permissions", MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        Catch ex As FileNotFoundException

        End Try

        Dim spamc As SpamClient = New SpamClientClass


        Try
            spamc.Init(folder, "")
        Catch
            MsgBox("Error initilazing SpamC : " & Err.Description, MsgBoxStyle.OKOnly, "SpamKiller ESB")
            Exit Sub
        End Try

        ' load the rules in spamd
        RuleList.Items.Clear()
        ' The list is cleared first because LoadRules only appends rows.
        LoadRules(spamc.getRules)
        ' Changes made before the restore are dropped with the rules they were made to.
        enabledRules.Clear()
        disabledRules.Clear()
        deletedRules.Clear()
        changedRules.Clear()
        MsgBox("Default Rule settings restored", MsgBoxStyle.OKOnly, "SpamKiller ESB")
    End Sub

    'Turn spamkiller on or off within the server
    Private Sub InitOnOff()
        ' If querying the event status throws, the on/off radios and their label are disabled, so
        ' the user cannot pick a state that could not be read.
        Dim eControl As New Common.EventControl

        Try
            If eControl.GetEventStatus Then
                TurnOnRadio.[Select]()
            Else
                TurnOffRadio.[Select]()
            End If
        Catch
            TurnOnRadio.Enabled = False
            TurnOffRadio.Enabled = False
            OnOffLabel.Enabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Writes the On radio's state. SaveSystemSettings wraps this call so a failure does not stop
    ''' the other saves.
    ''' </summary>
    Private Sub SaveOnOff()
        Dim eControl As New Common.EventControl
        eControl.SetEventStatus(TurnOnRadio.Checked)
    End Sub

    ''' <summary>
    ''' Takes effect immediately: zeros the five registry counters and their labels, then the
    ''' matching performance counters. The registry reset stands even if a counter cannot be opened.
    ''' </summary>
    Private Sub ResetStatsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetStatsButton.Click

        With RegKey
            .SetValue("mails_processed_stat", DEFAULT_MAILS_PROCESSED_STAT)
            .SetValue("spams_found_stat", DEFAULT_SPAMS_FOUND_STAT)
            .SetValue("subjects_changed_stat", DEFAULT_SUBJECTS_CHANGED_STAT)
            .SetValue("moved_to_user_stat", DEFAULT_MOVED_TO_USER_STAT)
            .SetValue("moved_to_system_stat", DEFAULT_MOVED_TO_SYSTEM_STAT)
        End With

        SpamFoundLabel.Text = "0"
        MailsProcessedLabel.Text = "0"
        SubjectsChangedLabel.Text = "0"
        ToSystemJunkLabel.Text = "0"
        ToUserJunkLabel.Text = "0"

        Try
            Dim psc As PerformanceCounter

            ' Counters are opened writable (readOnly False), which setting RawValue requires.
            ' Reusing psc just moves on to the next counter.
            psc = New PerformanceCounter("SpamKiller ESB", "Spam Found", False)
            psc.RawValue = 0

            psc = New PerformanceCounter("SpamKiller ESB", "Mails Processed", False)
            psc.RawValue = 0

            psc = New PerformanceCounter("SpamKiller ESB", "Subjects Changed", False)
            psc.RawValue = 0

            psc = New PerformanceCounter("SpamKiller ESB", "Moved to System Junk Folder", False)
            psc.RawValue = 0

            psc = New PerformanceCounter("SpamKiller ESB", "Moved to User Junk Folder", False)
            psc.RawValue = 0
        Catch
            MsgBox("Error resetting performance counters", MsgBoxStyle.OKOnly, "SpamKiller ESB")
        End Try

    End Sub

    ''' <summary>
    ''' A licence status above 0 only prompts the user, and loading continues. Any load error shows
    ''' its message and closes the form as soon as it loads.
    ''' </summary>
    Private Sub LoadSettings()
        Dim licenseFlag As Short
        Try
            Dim nLite As interop.nailitewrapper.INAILiteWrapper
            nLite = New interop.nailitewrapper.CNAILiteWrapperClass()
            Dim licStatus As Short
            ' IsSpamKillerLicensed fills licStatus and licenseFlag by reference.
            nLite.IsSpamKillerLicensed(licStatus, licenseFlag)
            If licStatus > 0 Then
                nLite.PromptUser()
            End If

            ' LoadConfigFromSpamd runs first because it initializes spamc before any rules or
            ' lists are read. The remaining loaders only read the registry and fill controls.
            LoadConfigFromSpamd()
            LoadActionSettings()
            SetStatLabels()
            InitSystemRadios()

            InitVersionNumber()

        Catch
            MsgBox("There was an error loading settings : " & Err.Description, MsgBoxStyle.OKOnly, "SpamKiller ESB")
            ' Not shown yet, so hiding would not keep Application.Run from showing it half-loaded.
            AddHandler Load, Sub() Close()
        End Try
    End Sub

    Private Sub InitVersionNumber()
        ' GetValue returns Nothing for a missing value, and concatenating Nothing adds no text, so
        ' the label still shows the fixed lines.
        Dim SAEngineVersion As String = RegKey.GetValue("SAEngineVersion")

        ProductVersionLabel.Text = _
            "SpamKiller ESB Version: 2.0" + vbCrLf + _
        " powered by " + vbCrLf + _
        "ZenleRen SpamAssassin Engine Version: " + SAEngineVersion


    End Sub
    ''' <summary>
    ''' A failed Init is rethrown as a plain exception, so LoadSettings shows "Error initilazing
    ''' SpamC" in its message box.
    ''' </summary>
    Private Sub LoadConfigFromSpamd()

        Try
            'if you get a rulespath from the registry use it, otherwise use default
            spamc.Init(RegKey.GetValue("RulesPath", DEFAULT_RULES_PATH), "")

        Catch
            Throw New Exception("Error initilazing SpamC")
        End Try


        ' load the rules in spamd
        LoadRules(spamc.getRules)


        ' Each list name given to getList is the same name that SaveConfigToSpamd uses with
        ' setList and clearList.
        LoadWhitelistFrom(spamc.getList("whitelist_from"))
        LoadWhitelistTo(spamc.getList("whitelist_to"))

        LoadBlacklistFrom(spamc.getList("blacklist_from"))
        LoadBlacklistTo(spamc.getList("blacklist_to"))

    End Sub


    Private Sub LoadActionSettings()
        ' Never is checked first as the fallback, so any attach_report value other than 1 or 2
        ' shows as never.
        AttachReportNeverRadio.Checked = True
        Select Case RegKey.GetValue("attach_report", DEFAULT_ATTACH_REPORT)
            Case 1
                AttachReportToSpamRadio.Checked = True
            Case 2
                AttachReportAlwaysRadio.Checked = True
        End Select

        ' The stored integer becomes a Boolean: 0 is unchecked, and any nonzero value is checked.
        RewriteSubjectCheckbox.Checked = RegKey.GetValue("rewrite_subject", DEFAULT_REWRITE_SUBJECT)
        SubjectPrefix.Text = RegKey.GetValue("subject_tag", DEFAULT_SUBJECT_TAG)
        SpamLevelStarsCheckbox.Checked = RegKey.GetValue("spam_level_stars", DEFAULT_SPAM_LEVEL_STARS)
        SpamLevelChar.Text = RegKey.GetValue("spam_level_char", DEFAULT_SPAM_LEVEL_CHAR)

        ' Examples: a stored 7 checks the box and sets the threshold to 7. A stored 0 leaves it
        ' unchecked with the designer's threshold. No value gives 5, which checks the box with
        ' threshold 5.
        UserJunkCheckbox.Checked = RegKey.GetValue("move_to_user", DEFAULT_MOVE_TO_USER_LEVEL)
        If UserJunkCheckbox.Checked Then _
            UserJunkThreshold.Value = RegKey.GetValue("move_to_user", DEFAULT_MOVE_TO_USER_LEVEL)

        ' Examples: no value gives 0, so the box is unchecked and the threshold is 15. A stored 12
        ' checks the box and sets the threshold to 12.
        SystemJunkCheckbox.Checked = RegKey.GetValue("move_to_system", DEFAULT_MOVE_TO_SYSTEM_ACTIVE)
        If SystemJunkCheckbox.Checked Then _
            SystemJunkThreshold.Value = _
                RegKey.GetValue("move_to_system", DEFAULT_MOVE_TO_SYSTEM_LEVEL) _
        Else _
            SystemJunkThreshold.Value = DEFAULT_MOVE_TO_SYSTEM_LEVEL
        SystemJunkFolder = RegKey.GetValue("system_junk_folder", DEFAULT_SYSTEM_JUNK_FOLDER)
    End Sub

    ''' <summary>
    ''' Stored counts are converted implicitly to label text; missing values show 0.
    ''' </summary>
    Private Sub SetStatLabels()
        SpamFoundLabel.Text = RegKey.GetValue("spams_found_stat", DEFAULT_SPAMS_FOUND_STAT)
        MailsProcessedLabel.Text = RegKey.GetValue("mails_processed_stat", DEFAULT_MAILS_PROCESSED_STAT)
        SubjectsChangedLabel.Text = RegKey.GetValue("subjects_changed_stat", DEFAULT_SUBJECTS_CHANGED_STAT)
        ToSystemJunkLabel.Text = RegKey.GetValue("moved_to_system_stat", DEFAULT_MOVED_TO_SYSTEM_STAT)
        ToUserJunkLabel.Text = RegKey.GetValue("moved_to_user_stat", DEFAULT_MOVED_TO_USER_STAT)
    End Sub

    Private Sub InitSystemRadios()
        ' Only log_level 10 counts as logging on; SaveSystemSettings writes 10 or 1. For
        ' allusers_protection, only 1 selects protect-all, and any other value selects group
        ' protection.
        Select Case RegKey.GetValue("log_level", 0)
            Case 10
                LoggingOnRadio.[Select]()
            Case Else
                LoggingOffRadio.[Select]()
        End Select
        Select Case RegKey.GetValue("allusers_protection", 0)
            Case 1
                ProtectAllRadio.[Select]()
            Case Else
                ProtectGroupRadio.[Select]()
        End Select

        'Spamkiller On/Off
        InitOnOff()
    End Sub

    ''' <summary>
    ''' Writes client settings, registry actions and system options, then restarts the application
    ''' last, after every value has been written.
    ''' </summary>
    Private Sub SaveChanges()
        SaveConfigToSpamd()
        SaveActionSettings()
        SaveSystemSettings()
        RestartServer()
    End Sub

    ''' <summary>
    ''' Rules go first, then each address list is replaced whole or cleared when empty. Finally the
    ''' threshold preference is set and savePrefs is called to persist the preferences.
    ''' </summary>
    Private Sub SaveConfigToSpamd()
        SaveRules()

        ' save the preferences on there
        If WhiteListFromList.Items.Count = 0 Then
            spamc.clearList("whitelist_from")
        Else
            spamc.setList(SaveWhitelistFrom(), "whitelist_from")
        End If

        If WhiteListToList.Items.Count = 0 Then
            spamc.clearList("whitelist_to")
        Else
            spamc.setList(SaveWhitelistTo(), "whitelist_to")
        End If

        If BlackListToList.Items.Count = 0 Then
            spamc.clearList("blacklist_to")
        Else
            spamc.setList(SaveBlacklistTo(), "blacklist_to")
        End If

        If BlackListFromList.Items.Count = 0 Then
            spamc.clearList("blacklist_from")
        Else
            spamc.setList(SaveBlacklistFrom(), "blacklist_from")
        End If

        ' set the threshold to the biggest one set
        spamc.set_userPref("threshold", "" & GetMaxThreshold)
        spamc.savePrefs()
    End Sub


    Private Sub SaveActionSettings()

        Dim tmpInt As Integer

        ' The three radios share a group, so exactly one branch writes the matching 0, 1 or 2.
        If (AttachReportNeverRadio.Checked) Then
            RegKey.SetValue("attach_report", 0)
        ElseIf (AttachReportToSpamRadio.Checked) Then
            RegKey.SetValue("attach_report", 1)
        ElseIf (AttachReportAlwaysRadio.Checked) Then
            RegKey.SetValue("attach_report", 2)
        End If

        ' Int of the checkbox state stores a nonzero number when checked and 0 when unchecked,
        ' which LoadActionSettings reads back as a Boolean.
        RegKey.SetValue("rewrite_subject", Int(RewriteSubjectCheckbox.Checked))
        RegKey.SetValue("subject_tag", SubjectPrefix.Text)
        RegKey.SetValue("spam_level_stars", Int(SpamLevelStarsCheckbox.Checked))
        RegKey.SetValue("spam_level_char", SpamLevelChar.Text)

        ' Stores 0 when off, which LoadActionSettings reads as unchecked.
        If UserJunkCheckbox.Checked Then
            tmpInt = Convert.ToInt32(UserJunkThreshold.Value)
        Else
            tmpInt = 0
        End If
        RegKey.SetValue("move_to_user", tmpInt)

        If SystemJunkCheckbox.Checked Then
            tmpInt = Convert.ToInt32(SystemJunkThreshold.Value)
            RegKey.SetValue("move_to_system", tmpInt)
        Else
            ' The value is removed rather than zeroed. The False argument avoids an exception when
            ' it is already absent.
            RegKey.DeleteValue("move_to_system", False)
        End If
        RegKey.SetValue("system_junk_folder", SystemJunkFolder)


    End Sub

    ''' <summary>
    ''' Failures from the event status call are ignored here, so the registry writes below still
    ''' happen.
    ''' </summary>
    Private Sub SaveSystemSettings()

        ' Turn spamkiller on or off
        ' ignore if eventModule fails
        Try
            SaveOnOff()
        Catch
        End Try

        If LoggingOnRadio.Checked Then
            RegKey.SetValue("log_level", 10)
        Else
            RegKey.SetValue("log_level", 1)
        End If

        If ProtectAllRadio.Checked Then
            RegKey.SetValue("allusers_protection", 1)

        Else
            RegKey.SetValue("allusers_protection", 0)
        End If

    End Sub

    ''' <summary>
    ''' Prefers the system threshold whenever its box is checked, then the user threshold, then 5.
    ''' For example, system 8 with user 10 returns 8, and neither box checked returns 5.
    ''' </summary>
    Private Function GetMaxThreshold() As Decimal
        Dim max As Decimal = 5
        If SystemJunkCheckbox.Checked Then
            max = SystemJunkThreshold.Value

        ElseIf UserJunkCheckbox.Checked Then
            max = UserJunkThreshold.Value

        End If

        Return max
    End Function

    ''' <summary>
    ''' Saves and closes; the pending rule lists are discarded with the form.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        SaveChanges()

        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without saving. A stats reset or rule restore done earlier has already been written.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Apply is disabled before saving, and UIChanged re-enables it on the next change.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        ApplyButton.Enabled = False
        SaveChanges()
        'We should clear the list now not reload it so changes can happen between them.
        enabledRules.Clear()
        disabledRules.Clear()
        deletedRules.Clear()
        changedRules.Clear()

    End Sub

    ''' <summary>
    ''' The progress bar counts three steps: catalog created, application shut down, application
    ''' started. If shutdown or start fails, a message is shown and the dialog is still closed.
    ''' </summary>
    Private Sub RestartServer()

        Dim box As New ProgressDialog

        With box
            .MessageLabel.Text = "Restarting server"
            .MyProgressBar.Minimum = 0
            .MyProgressBar.Maximum = 3
            .MyProgressBar.Value = 0

            .Show()
        End With

        Dim Catalog As interop.comadmin.COMAdminCatalog = New interop.comadmin.COMAdminCatalogClass
        box.MyProgressBar.Value = 1
        Try
            ' The COM+ application is addressed by name; it is shut down and then started so the
            ' new settings take effect.
            Catalog.ShutdownApplication("SpamKiller ESB")
            box.MyProgressBar.Value = 2
            Catalog.StartApplication("SpamKiller ESB")
            box.MyProgressBar.Value = 3
        Catch
            MsgBox("Error restarting application")
        End Try


        box.Close()
        box = Nothing


    End Sub
    ''' <summary>
    ''' Any change in the listed controls, including clicks on the list buttons even when their
    ''' dialog is cancelled, marks the form as having unsaved changes.
    ''' </summary>
    Private Sub UIChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserJunkThreshold.ValueChanged, SystemJunkThreshold.ValueChanged, TurnOnRadio.CheckedChanged, LoggingOffRadio.CheckedChanged, AttachReportAlwaysRadio.CheckedChanged, AttachReportNeverRadio.CheckedChanged, BlackListToRemoveButton.Click, BlackListToAddButton.Click, BlackListToEditButton.Click, BlackListFromAddButton.Click, BlackListFromRemoveButton.Click, BlackListFromEditButton.Click, WhiteListToRemoveButton.Click, WhiteListToAddButton.Click, WhiteListFromAddButton.Click, WhiteListFromEditButton.Click, WhiteListFromRemoveButton.Click, WhiteListToEditButton.Click, AddRuleButton.Click, EditRuleButton.Click, RemoveRuleButton.Click, ChangeSystemJunkButton.Click, RuleList.SelectedIndexChanged, RuleList.Click, ProtectAllRadio.CheckedChanged, SystemJunkCheckbox.CheckedChanged, UserJunkCheckbox.CheckedChanged, RewriteSubjectCheckbox.CheckedChanged, SpamLevelStarsCheckbox.CheckedChanged, SpamLevelChar.TextChanged, SubjectPrefix.TextChanged, UserJunkThreshold.TextChanged, SystemJunkThreshold.TextChanged
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Also bound to SelectedIndexChanged, and gives Edit and Remove the same enabled state as
    ''' RuleList_SelectedIndexChanged.
    ''' </summary>
    Private Sub RuleSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RuleList.SelectedIndexChanged
        If RuleList.SelectedItems.Count = 0 Then
            RemoveRuleButton.Enabled = False
            EditRuleButton.Enabled = False
        Else
            RemoveRuleButton.Enabled = True
            EditRuleButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection when the rules tab appears raises SelectedIndexChanged, which
    ''' disables Edit and Remove until a row is picked.
    ''' </summary>
    Private Sub RuleTabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RulesTab.VisibleChanged
        If RulesTab.Visible Then
            RuleList.SelectedItems.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Leaving the spam level character empty shows a message and puts focus back in the box.
    ''' </summary>
    Private Sub SpamLevelChar_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpamLevelChar.Leave
        If SpamLevelChar.Text.Length = 0 Then
            MsgBox("Please enter a Spam level character", MsgBoxStyle.OKOnly, "Error")
            SpamLevelChar.Focus()
        End If
    End Sub

End Class
