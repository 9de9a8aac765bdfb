Imports System.IO
Imports Microsoft.Win32
Imports interop.spamc
Imports ServerConfig
Imports Xunit

''' <summary>
''' Drives the settings window as a user would: tabs, controls and buttons. A dialog a click opens
''' is answered by a timer on the test's thread, which ticks inside the dialog's own modal loop.
''' </summary>
Public Class ConfigFormTests
    Implements IDisposable

    ''' <summary>
    ''' Every test gets its own home, so rule files written by one test are not seen by another.
    ''' </summary>
    Private ReadOnly Home As String = StubsHome.Fresh()
    Private ReadOnly Rules As String = Path.Combine(Home, "rules")
    Private ReadOnly Key As RegistryKey

    Public Sub New()
        ' A few stock files keep the window quick to open: the defaults, the body tests, the lists' rules, the scores.
        For Each file As String In Directory.GetFiles(Rules, "*.cf")
            ' Only .cf files other than these four are deleted; other files in the rules folder
            ' stay.
            If Array.IndexOf({"10_default_prefs.cf", "20_body_tests.cf", "50_scores.cf", "60_welcomelist.cf"}, Path.GetFileName(file)) < 0 Then IO.File.Delete(file)
        Next
        ' The key as setup and the installer leave it (one registry serves the whole run).
        Registry.LocalMachine.DeleteSubKeyTree("Software\Network Associates\SpamKiller ESB", False)
        Key = Registry.LocalMachine.CreateSubKey("Software\Network Associates\SpamKiller ESB")
        Key.SetValue("RulesPath", Rules)
        Key.SetValue("SAEngineVersion", "4.0.1")
        Key.SetValue("EmailDomain", "example.com")
        Register(Home, True)
        ' The catalog holds one application, which Apply shuts down and starts again.
        IO.File.WriteAllText(Path.Combine(Home, "complus"), "Applications" & vbTab & vbTab & "Name=SpamKiller ESB" & vbTab & "ID={0A1B2C3D-0000-0000-0000-000000000001}" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the forms first, because each Close removes a form from OpenForms while
        ' the loop runs. Closing them keeps a failed test's windows from reaching the next test.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
    End Sub

    Private Function Text(ByVal ParamArray parts() As String) As String
        ' The parts are joined first, then the result is placed under the home.
        Dim file As String = Path.Combine(Home, Path.Combine(parts))
        ' A file that was never written reads as an empty string, so a test can check that nothing
        ' was saved.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    ''' <summary>
    ''' Runs the click and gives each dialog it opens to the next answer. A dialog with no answer
    ''' left is closed, so a test fails instead of hanging. Returns the dialogs' captions.
    ''' </summary>
    Private Function Answering(ByVal click As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        ' Holds the captions of the dialogs seen, in the order the timer found them.
        Dim shown As New List(Of String)
        Dim left As New Queue(Of Action(Of Form))(answers)
        ' A dialog stays open across several ticks, and this set makes sure each one is answered
        ' only once.
        Dim handled As New HashSet(Of Form)
        ' The timer runs on the test's thread, so it ticks only while a message loop runs there.
        ' Here that loop is the modal loop of a dialog the click opened.
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If dialog.Modal AndAlso dialog.Visible AndAlso handled.Add(dialog) Then
                        shown.Add(dialog.Text)
                        ' Answers are used in queue order; any dialog past the last answer gets
                        ' Cancel.
                        If left.Count > 0 Then left.Dequeue()(dialog) Else dialog.DialogResult = DialogResult.Cancel
                    End If
                Next
            End Sub
        timer.Start()
        ' This returns only after every dialog the click opened has closed.
        click()
        ' The timer is disposed before the asserts, so no tick can reach a dialog from a later
        ' click.
        timer.Dispose()
        ' An answer left over means an expected dialog never opened.
        Assert.Empty(left)
        Return shown
    End Function

    Private ReadOnly Yes As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.Yes
    Private ReadOnly Ok As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.OK

    Private Function Entry(ByVal address As String) As Action(Of Form)
        ' Types an address and presses Save, as a user would in the list entry dialog.
        Return Sub(dialog)
                   CType(dialog, ListAddEditForm).Address.Text = address
                   CType(dialog, ListAddEditForm).SaveButton.PerformClick()
               End Sub
    End Function

    Private Function Open() As ConfigForm
        Dim form As ConfigForm = Nothing
        ' Building the window loads its settings. Any box shown during that load is cancelled and
        ' recorded here, which fails the test.
        Assert.Empty(Answering(Sub() form = New ConfigForm))
        form.Show()
        Return form
    End Function

    Private Function Row(ByVal form As ConfigForm, ByVal name As String) As ListViewItem
        ' Returns Nothing when no row has this name, which lets a test check that a rule is gone.
        ' Two rows with the same name throw.
        Return form.RuleList.Items.Cast(Of ListViewItem)().SingleOrDefault(Function(item) item.Text = name)
    End Function

    <Fact>
    Public Sub OpeningShowsTheRulesListsActionsStatisticsAndOnOffState()
        ' A score of 0 shows GTUBE with its box cleared, and the custom rule's score shows in its
        ' row.
        IO.File.WriteAllText(Path.Combine(Rules, "rules.cf"), "body MY_OFFER /special offer/" & vbLf & "score MY_OFFER 2.5" & vbLf & "score GTUBE 0" & vbLf)
        ' Each line fills the list named by its directive.
        IO.File.WriteAllText(Path.Combine(Rules, "whitelist.cf"), "whitelist_from friend@example.org" & vbLf & "blacklist_to trap@example.com" & vbLf)
        Key.SetValue("attach_report", 1)
        Key.SetValue("subject_tag", "[SPAM]")
        Key.SetValue("move_to_user", 0)
        Key.SetValue("move_to_system", 20)
        Key.SetValue("spams_found_stat", 7)
        ' A registration that is turned off shows as the off radio.
        Register(Home, False)

        Dim form As ConfigForm = Open()
        Assert.False(Row(form, "GTUBE").Checked)
        ' Column 3 holds the rule's score.
        Assert.Equal("2.5", Row(form, "MY_OFFER").SubItems(3).Text)
        Assert.Equal({"friend@example.org"}, form.WhiteListFromList.Items.Cast(Of String)())
        Assert.Equal({"trap@example.com"}, form.BlackListToList.Items.Cast(Of String)())
        Assert.True(form.AttachReportToSpamRadio.Checked)
        Assert.Equal("[SPAM]", form.SubjectPrefix.Text)
        Assert.False(form.UserJunkCheckbox.Checked)
        Assert.Equal(20D, form.SystemJunkThreshold.Value)
        Assert.Equal("7", form.SpamFoundLabel.Text)
        Assert.True(form.TurnOffRadio.Checked)
        ' Apply stays disabled until something changes.
        Assert.False(form.ApplyButton.Enabled)

        ' A custom rule opens in the rule dialog with its definition.
        Dim definition As String = Nothing
        form.TabControl.SelectedTab = form.RulesTab
        Row(form, "MY_OFFER").Selected = True
        Answering(Sub() form.EditRuleButton.PerformClick(),
                  Sub(dialog)
                      definition = CType(dialog, RuleAddEditForm).RuleDefinition.Text
                      ' Cancel leaves the rule as it was.
                      CType(dialog, RuleAddEditForm).CancelMeButton.PerformClick()
                  End Sub)
        Assert.Equal("/special offer/", definition)
    End Sub

    <Fact>
    Public Sub AWindowWhoseSettingsFailToLoadSaysSoAndCloses()
        ' A rules folder that does not exist makes loading fail.
        Key.SetValue("RulesPath", Path.Combine(Home, "missing"))
        Dim form As ConfigForm = Nothing
        ' One OK answers the single error box the constructor shows.
        Assert.Equal({"SpamKiller ESB"}, Answering(Sub() form = New ConfigForm, Ok))
        form.Show()
        ' After the box the window has closed itself, so Show leaves it hidden.
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub AnEditedRuleIsSavedAndACancelledEditLeavesItAsItWas()
        IO.File.WriteAllText(Path.Combine(Rules, "rules.cf"), "body MY_OFFER /special offer/" & vbLf & "describe MY_OFFER Offers" & vbLf & "score MY_OFFER 2.5" & vbLf)
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.RulesTab
        ' The first pass saves the description "Saved" and a score of 3. The second pass types
        ' other values and cancels. Both passes check for the saved values, so the cancelled pass
        ' must leave rules.cf as the first pass wrote it.
        For Each save As Boolean In {True, False}
            Row(form, "MY_OFFER").Selected = True
            Answering(Sub() form.EditRuleButton.PerformClick(),
                      Sub(dialog)
                          With CType(dialog, RuleAddEditForm)
                              .RuleDescription.Text = If(save, "Saved", "Changed then cancelled")
                              .RuleScore.Value = If(save, 3, 9)
                              If save Then .SaveButton.PerformClick() Else .CancelMeButton.PerformClick()
                          End With
                      End Sub)
            ' Apply runs in both passes, so the cancelled edit is checked as written to disk, not
            ' only in the list.
            form.ApplyButton.PerformClick()
            Assert.Contains("describe MY_OFFER Saved", Text("rules", "rules.cf"))
            Assert.Contains("score MY_OFFER 3", Text("rules", "rules.cf"))
        Next
    End Sub

    <Fact>
    Public Sub AnAddressWithAnInnerSpaceIsRefusedAnEmptyOneAddsNothingAndCancelSavesNothing()
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.BlackListTab
        Assert.Equal({"Add New Blacklist From Address", "SpamKiller ESB"},
                     Answering(Sub() form.BlackListFromAddButton.PerformClick(), Entry(" bad guy@example.com "), Ok))
        Answering(Sub() form.BlackListFromAddButton.PerformClick(), Entry("   "))
        Assert.Empty(form.BlackListFromList.Items)
        ' With the list empty nothing is selected, so editing stays disabled.
        Assert.False(form.BlackListFromEditButton.Enabled)

        Answering(Sub() form.BlackListFromAddButton.PerformClick(), Entry("spammer@example.net"))
        ' An edit left by the close box changes nothing.
        form.BlackListFromList.SelectedIndex = 0
        Answering(Sub() form.BlackListFromEditButton.PerformClick(),
                  Sub(dialog)
                      CType(dialog, ListAddEditForm).Address.Text = "other@example.net"
                      ' The new text is typed, then the close box is used instead of Save.
                      dialog.Close()
                  End Sub)
        Assert.Equal({"spammer@example.net"}, form.BlackListFromList.Items.Cast(Of String)())
        ' Cancel leaves without saving: the whitelist file was never written, and Text reads it as
        ' empty.
        form.CancelButton.PerformClick()
        Assert.False(form.Visible)
        Assert.Equal("", Text("rules", "whitelist.cf"))
    End Sub

    <Fact>
    Public Sub ACustomRuleIsAddedDisabledAndRemovedThroughApplyAndAStockRuleCannotBeEdited()
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.RulesTab
        Answering(Sub() form.AddRuleButton.PerformClick(),
                  Sub(dialog)
                      With CType(dialog, RuleAddEditForm)
                          .RuleName.Text = "CHEAP_PILLS"
                          .RuleDescription.Text = "Pills in the subject"
                          ' Index 0 of the class list writes the rule as a header rule, as the
                          ' check below shows.
                          .RuleClass.SelectedIndex = 0
                          .RuleDefinition.Text = "Subject =~ /cheap pills/i"
                          .RuleScore.Value = 4
                          .SaveButton.PerformClick()
                      End With
                  End Sub)
        ' Apply writes both the rule line and its score line.
        form.ApplyButton.PerformClick()
        Assert.Contains("header CHEAP_PILLS Subject =~ /cheap pills/i", Text("rules", "rules.cf"))
        Assert.Contains("score CHEAP_PILLS 4", Text("rules", "rules.cf"))

        ' A user clicks the row and clears its box.
        Row(form, "CHEAP_PILLS").Selected = True
        Row(form, "CHEAP_PILLS").Checked = False
        ' Applies, closes and reopens the window, so the cleared box is read back from disk rather
        ' than from the list in memory.
        form.ApplyButton.PerformClick()
        form.Close()
        form = Open()
        Assert.False(Row(form, "CHEAP_PILLS").Checked)

        form.TabControl.SelectedTab = form.RulesTab
        Row(form, "TRACKER_ID").Selected = True
        ' A stock rule: both edit and remove give one box each, and the row stays.
        Assert.Equal({"SpamKiller ESB"}, Answering(Sub() form.EditRuleButton.PerformClick(), Ok))
        Assert.Equal({"SpamKiller ESB"}, Answering(Sub() form.RemoveRuleButton.PerformClick(), Ok))
        Assert.NotNull(Row(form, "TRACKER_ID"))

        Row(form, "CHEAP_PILLS").Selected = True
        ' An edit still pending when the rule is removed does not bring it back.
        Answering(Sub() form.EditRuleButton.PerformClick(), Sub(dialog) CType(dialog, RuleAddEditForm).SaveButton.PerformClick())
        Answering(Sub() form.RemoveRuleButton.PerformClick(), Yes)
        form.ApplyButton.PerformClick()
        Assert.DoesNotContain("CHEAP_PILLS", Text("rules", "rules.cf"))
    End Sub

    <Fact>
    Public Sub RestoreDefaultsDeletesTheCustomRulesAndTheChangesNotYetApplied()
        IO.File.WriteAllText(Path.Combine(Rules, "rules.cf"), "body MY_OFFER /special offer/" & vbLf)
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.RulesTab
        Row(form, "GTUBE").Selected = True
        ' A pending change to a stock rule, made before the restore.
        Row(form, "GTUBE").Checked = False
        ' Yes confirms the restore, and OK answers the box that follows it.
        Answering(Sub() form.RestoreRulesButton.PerformClick(), Yes, Ok)
        ' The custom rules file is deleted at once, before any Apply.
        Assert.False(IO.File.Exists(Path.Combine(Rules, "rules.cf")))
        Assert.Null(Row(form, "MY_OFFER"))
        ' The unapplied uncheck is thrown away along with everything else.
        Assert.True(Row(form, "GTUBE").Checked)
        form.ApplyButton.PerformClick()
        ' Applying after the restore does not recreate the file.
        Assert.False(IO.File.Exists(Path.Combine(Rules, "rules.cf")))
    End Sub

    <Fact>
    Public Sub ApplySavesEveryTabSwitchesTheSinkAndRestartsTheApplication()
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.WhitelistTab
        Answering(Sub() form.WhiteListToAddButton.PerformClick(), Entry("boss@example.com"))
        form.TabControl.SelectedTab = form.ActionTab
        form.AttachReportAlwaysRadio.Checked = True
        form.SpamLevelStarsCheckbox.Checked = True
        form.UserJunkThreshold.Value = 8
        form.SystemJunkCheckbox.Checked = True
        form.SystemJunkThreshold.Value = 12
        form.TabControl.SelectedTab = form.SystemTab
        form.TurnOffRadio.Checked = True
        form.LoggingOnRadio.Checked = True
        form.ProtectAllRadio.Checked = True
        form.ApplyButton.PerformClick()

        ' Each setting lands as an integer value: the always radio as 2, the two thresholds as 8
        ' and 12, logging on as 10, and protecting all users as 1.
        Assert.Equal({2, 8, 12, 10, 1}, {"attach_report", "move_to_user", "move_to_system", "log_level", "allusers_protection"}.Select(Function(name) CInt(Key.GetValue(name))))
        ' The file holds only the new address and required_score. Here the score is taken from the
        ' checked system threshold of 12.
        Assert.Equal({"whitelist_to boss@example.com", "required_score 12"}, IO.File.ReadAllLines(Path.Combine(Rules, "whitelist.cf")))
        Assert.Contains("Enabled: False", Text(StoreEvents, "SpamKillerNewMailEvent"))
        Assert.Contains("SpamKillerSMTPEventSink" & vbTab & "False", Text("smtpbindings"))
        ' The application is shut down and started again, exactly once each.
        Assert.Equal("shutdown SpamKiller ESB" & vbLf & "start SpamKiller ESB" & vbLf, Text("complus.log"))

        ' Opened again, the window shows what was saved; OK saves and closes.
        form.Close()
        form = Open()
        Assert.Equal({"boss@example.com"}, form.WhiteListToList.Items.Cast(Of String)())
        Assert.True(form.AttachReportAlwaysRadio.Checked)
        Assert.True(form.SpamLevelStarsCheckbox.Checked)
        Assert.Equal({8D, 12D}, {form.UserJunkThreshold.Value, form.SystemJunkThreshold.Value})
        Assert.True(form.TurnOffRadio.Checked AndAlso form.LoggingOnRadio.Checked AndAlso form.ProtectAllRadio.Checked)

        form.TabControl.SelectedTab = form.ActionTab
        form.SystemJunkCheckbox.Checked = False
        ' OK saves as Apply does, then hides the window.
        form.OKButton.PerformClick()
        Assert.False(form.Visible)
        ' With its box cleared, the system threshold value is deleted from the key rather than set
        ' to zero.
        Assert.Null(Key.GetValue("move_to_system"))
        ' With no system threshold, required_score falls back to the user threshold of 8.
        Assert.Contains("required_score 8", Text("rules", "whitelist.cf"))
    End Sub

    <Fact>
    Public Sub ResetZeroesTheStatisticsEvenWhenTheCountersCannotBeReset()
        ' Counters seeded directly in the registry show up as labels when the window opens.
        Key.SetValue("mails_processed_stat", 42)
        Key.SetValue("spams_found_stat", 7)
        Dim form As ConfigForm = Open()
        Assert.Equal("42", form.MailsProcessedLabel.Text)
        ' Mono keeps no performance counter category across processes: the error is reported, the reset stays.
        Assert.Equal({"SpamKiller ESB"}, Answering(Sub() form.ResetStatsButton.PerformClick(), Ok))
        Assert.Equal({"0", "0"}, {form.MailsProcessedLabel.Text, form.SpamFoundLabel.Text})
        ' Both registry values are written back as 0 even though the counter reset failed.
        Assert.Equal({0, 0}, {Key.GetValue("mails_processed_stat"), Key.GetValue("spams_found_stat")})
    End Sub

    <Fact>
    Public Sub TheEngineScoresWithTheSavedListsThresholdAndRulesAndAUsersOwnList()
        Dim form As ConfigForm = Open()
        form.TabControl.SelectedTab = form.BlackListTab
        ' A blacklist pattern that matches every sender in the domain.
        Answering(Sub() form.BlackListFromAddButton.PerformClick(), Entry("*@spammer.example"))
        form.TabControl.SelectedTab = form.ActionTab
        ' With the system box left cleared, this value becomes required_score, the engine's
        ' threshold.
        form.UserJunkThreshold.Value = 7
        ' OK saves the list and the threshold to the rules folder before the engine reads it.
        form.OKButton.PerformClick()

        ' As the sink does it: alice's own list, then her message.
        Dim spamc As New SpamClientClass
        ' The engine reads the rules folder that the window just saved into.
        spamc.Init(Rules, "")
        ' The second user's own prefs are loaded, given a whitelist entry for the same pattern,
        ' and saved before any message is scored.
        spamc.loadPrefs("alice")
        spamc.addtoList(New Object() {"*@spammer.example"}, "whitelist_from")
        spamc.savePrefs()
        Dim message As String = "From: offers@spammer.example" & vbCrLf & "To: bob@example.com" & vbCrLf & "Subject: hello" & vbCrLf & vbCrLf & "hi" & vbCrLf
        Dim bob As New SpamReport, alice As New SpamReport
        ' The same message is scored for both users: one has only the global blacklist, while the
        ' other also has her own whitelist entry.
        spamc.ProcessMessage(message, "bob", bob)
        spamc.ProcessMessage(message, "alice", alice)
        ' A blacklist hit pushes the score to at least 100, far above the threshold.
        Assert.True(bob.score >= 100)
        ' The threshold is the 7 saved from the window.
        Assert.Equal(7.0, bob.threshold)
        Assert.Contains("USER_IN_BLOCKLIST", bob.report)
        ' The user's own whitelist entry shows up in her report.
        Assert.Contains("USER_IN_WELCOMELIST", alice.report)
    End Sub
End Class
