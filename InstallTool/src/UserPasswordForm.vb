Public Class UserPasswordForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    '<Summary>
    'Gets  user & password bits from the user
    'Returns true if successful, false if not
    '</Summary>
    Public Function GetUserInfo(ByRef user As String, ByRef pass As String, ByRef domain As String) As Boolean
        ' Only OK with verified details ends the dialog with OK; the close box clears the
        ' username as Cancel does.
        If ShowDialog() <> System.Windows.Forms.DialogResult.OK Then UsernameText.Text = ""

        user = UsernameText.Text
        pass = PasswordText.Text
        domain = DomainText.Text
        Dispose()

        ' Cancel and the close box clear the username, so an empty user is how cancellation
        ' reaches the caller.
        If user = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    '<Summary>
    'Checks user/pass validity
    'Returns a bool
    '</Summary>
    Private Function VerifyUser() As Boolean
        'Returns true or false
        Dim domain, user, pass As String

        ' Only domain and user are logged, never the password.
        Log("Verifying user: " & DomainText.Text & "/" & UsernameText.Text)
        Try
            domain = DomainText.Text
            user = UsernameText.Text
            pass = PasswordText.Text

            Dim iADs As Object
            iADs = GetObject("WinNT:")

            Dim authenticationFlags As Integer = 0
            ' Binding to the WinNT provider with these credentials throws if they are rejected;
            ' the Catch turns any failure into False.
            iADs.opendsobject("WinNT://" & domain, user, pass, authenticationFlags)
            Log("User verified")
            Return True
        Catch
            Log("User not verified")
            Return False
        End Try
    End Function

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        'Check user/pass validity; rejected details keep the dialog open
        If VerifyUser() = False Then
            MsgBox("Invalid username/password.")
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        MsgBox("You have not installed all components, SpamKiller ESB will not function correctly until you do.")
        UsernameText.Text = ""
    End Sub

    Private Sub UserPasswordForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim winUser As String = System.Security.Principal.WindowsIdentity.GetCurrent.Name

        'Default user/password to current details
        UsernameText.Text = Mid(winUser, InStr(1, winUser, "\") + 1)
        DomainText.Text = Strings.Left(winUser, InStr(1, winUser, "\") - 1)

        MsgBox("Setup will now ask you for the username and password of the user you wish to install SpamKiller ESB as.")
    End Sub
End Class
