''' <summary>
''' Dialog that collects a rule's name, definition, target and score, validates them on Save, and
''' hides rather than closes on either button so the caller can then read Cancelled and the entered
''' values.
''' </summary>
Public Class RuleAddEditForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True only by the Cancel button, so a caller can tell a cancel from a successful Save.
    ''' </summary>
    Public Cancelled As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub CancelMeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelMeButton.Click
        Cancelled = True
        Hide()
    End Sub

    ''' <summary>
    ''' Walks the string one character at a time with 1-based Mid and fails at the first character
    ''' that is neither a letter, a digit nor an underscore; "rule_1" passes, "rule-1" fails at the
    ''' hyphen.
    ''' </summary>
    Private Function ValidateChars(ByVal str As String) As Boolean
        Dim intCount

        For intCount = 1 To Len(str)
            If Not Char.IsLetterOrDigit(Mid(str, intCount, 1)) And _
         Mid(str, intCount, 1) <> "_" Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' Checks run in order and stop at the first failure, which shows a message, focuses that
        ' control and leaves the form open.
        If RuleName.Text = "" Then
            MsgBox("Please enter a rule name", MsgBoxStyle.OkOnly, "Error")
            RuleName.Focus()
            Exit Sub
        End If
        If RuleDefinition.Text = "" Then
            MsgBox("Please enter a rule definition", MsgBoxStyle.OkOnly, "Error")
            RuleDefinition.Focus()
            Exit Sub
        End If
        If RuleClass.Text = "" Then
            MsgBox("Please select where rule applies to", MsgBoxStyle.OkOnly, "Error")
            RuleClass.Focus()
            Exit Sub
        End If
        ' The control's own limits are rejected: with Minimum 0 and Maximum 100, only 1 to 99
        ' pass.
        If RuleScore.Value > RuleScore.Maximum - 1 Or RuleScore.Value < RuleScore.Minimum + 1 Then
            MsgBox("The score must be between " & (RuleScore.Minimum + 1) & " and " & (RuleScore.Maximum - 1), MsgBoxStyle.OkOnly, "Out of range")
            RuleScore.Focus()
            Exit Sub
        End If
        If Not ValidateChars(RuleName.Text) Then
            MsgBox("Rule Name can only contain letters, digits and underscores", MsgBoxStyle.OkOnly, "Error")
            RuleName.Focus()
            Exit Sub
        End If

        ' Hides instead of closing, so the entered values stay readable; Cancelled stays False.
        ' The result ends the dialog too: under Mono, a dialog ended by Hide alone leaves the window behind it disabled.
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

End Class
