Imports System.IO
Imports Xunit

''' <summary>Runs InstallTool.exe as the installer does, as a child mono process on a fresh $STUBS_HOME.</summary>
Public Class InstallToolTests
    ''' <summary>
    ''' The users container DN, used both for the group entries the tests expect and for the user
    ''' entries they add.
    ''' </summary>
    Private Const Users As String = "CN=Users,DC=corp,DC=example,DC=com"
    ''' <summary>
    ''' Each test gets a fresh home, so each child install starts from the seed.
    ''' </summary>
    Private ReadOnly Home As String = StubsHome.Fresh()

    ''' <summary>
    ''' Starts InstallTool.exe under mono with the given arguments, waits for it, and returns the
    ''' install log's text, or an empty string when no log was written.
    ''' </summary>
    Private Function Run(ParamArray args() As String) As String
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallTool.exe")
        ' Every argument is wrapped in double quotes, so one holding spaces or a backslash still
        ' arrives as a single argument.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False}
        info.EnvironmentVariables("STUBS_HOME") = Home
        ' The child reads its registry from this home's folder. The test process cannot switch,
        ' since its registry folder was fixed by the first home of the run.
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Home, "registry")
        info.EnvironmentVariables("COMPUTERNAME") = "MAIL01"
        ' MONO_IOMAP=all lets the child's Windows-style paths resolve on this file system,
        ' ignoring case and backslashes.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using child As Process = Process.Start(info)
            ' A child still running after 60 seconds, such as one waiting on a prompt, fails the
            ' test instead of hanging it.
            Assert.True(child.WaitForExit(60000))
        End Using
        Dim log As String = Path.Combine(Home, "install", "Install.log")
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    Private Function Read(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(Home, name))
    End Function

    Private Function RegistryValues() As String
        Return Read("registry/LocalMachine/software/network associates/spamkiller esb/values.xml")
    End Function

    Private Sub AddToDirectory(ByVal ldif As String)
        ' The leading line feed leaves a blank line after the previous entry, which is what
        ' separates LDIF entries.
        File.AppendAllText(Path.Combine(Home, "directory.ldif"), vbLf & ldif)
    End Sub

    <Fact>
    Public Sub SilentInstallSetsUpEveryPart()
        ' The vendor's key without the old product's key under it is no upgrade.
        Directory.CreateDirectory(Path.Combine(Home, "registry/LocalMachine/software/galvolix"))
        ' Passing all four arguments makes the run unattended.
        Dim log As String = Run("00FF10", "CORP", "admin", "Secret#1")
        Assert.DoesNotContain("Upgrade detected", log)

        Assert.Contains("type=""bytearray"">AP8Q</value>", RegistryValues())
        Dim complus As String() = Read("complus").Split(ControlChars.Lf)
        ' Single fails unless the catalog holds exactly one application line. Its fields are
        ' tab-separated.
        Dim app As String = complus.Single(Function(l) l.StartsWith("Applications"))
        Assert.Contains("Name=SpamKiller ESB", app)
        Assert.Contains("Identity=CORP\admin" & vbTab & "Password=Secret#1", app)
        ' Substring(3) drops the "ID=" prefix, leaving the application id that the component's
        ' line must start with.
        Dim appId As String = app.Split(vbTab).Single(Function(v) v.StartsWith("ID=")).Substring(3)
        Assert.Contains(complus, Function(l) l.StartsWith("Components" & vbTab & appId) AndAlso l.EndsWith("ProgID=SpamAssassinEnterprise.NewMailSink"))

        Dim ldif As String = Read("directory.ldif")
        ' Exactly two lines carry this descriptor, matching the two stores whose permissions the
        ' log reports below.
        Assert.Equal(2, ldif.Split(ControlChars.Lf).Count(Function(l) l = "ntSecurityDescriptor: (0;3;983551;0;CORP\Domain Admins)(0;3;983551;0;CORP\admin)"))
        ' The group's dn must be followed directly by its two objectClass lines.
        Assert.Contains("dn: CN=SpamKiller Users," & Users & vbLf & "objectClass: top" & vbLf & "objectClass: group", ldif)
        Assert.Contains("GroupType: -2147483644", ldif)

        Dim mail As String = Read(StoreEvents & "/SpamKillerNewMailEvent")
        Assert.Contains("SinkClass: SpamAssassinEnterprise.NewMailSink", mail)
        Assert.Contains("""DAV:getcontentlength"" < 262144", mail)
        Assert.Contains("Enabled: True", mail)
        Dim contact As String = Read(StoreEvents & "/SpamKillerNewContactEvent")
        Assert.Contains("Criteria: WHERE ""DAV:contentclass"" = 'urn:content-classes:person'", contact)
        Assert.Contains("Enabled: True", contact)
        ' The directory's DNS domain holds no store; the fallback finds the e-mail domain and keeps it.
        Assert.Contains("<value name=""EmailDomain""" & vbLf & "type=""string"">example.com</value>", RegistryValues())

        Assert.Contains("W3SVC/1/Root/spamkiller/userprefs.asp" & vbTab & "IIsWebFile" & vbTab & "AuthAnonymous=False" & vbTab & "AuthBasic=False" & vbTab & "AuthNTLM=True", Read("metabase"))

        ' Each expected log line is prefixed with ":: ". The list includes an error for the first
        ' domain tried, yet the install still finishes, so that error is not fatal.
        For Each line In {"Found 3 mailboxes on MAIL01", "Com+ Application added", "'SpamAssassinEnterprise.NewMailSink' component Installed",
                          "Set permissions on Mailbox store: 3F2B8C61-5D4E-4A7B-9C1D-2E6F8A0B4C17", "Set permissions on Public store: A47E0D92-1B3C-4F5A-8E6D-7C9B0A1F2E38",
                          "SpamKiller Users group created", "Error Registering Store Events: The store path does not exist: file://./backofficestorage/ADMIN/corp.example.com/",
                          "Store Events registered on: file://./backofficestorage/ADMIN/example.com/", "IIS page modified", "Component installation finished"}
            Assert.Contains(":: " & line, log)
        Next
    End Sub

    <Fact>
    Public Sub AnUnattendedInstallThatFindsNoStoreUnderEitherDomainFailsWithoutAPrompt()
        ' With the store folder renamed, neither domain has one. The logged general error shows
        ' the run ended on its own, since a prompt would have failed the 60-second wait in Run.
        Directory.Move(Path.Combine(Home, "store/ADMIN/example.com"), Path.Combine(Home, "store/ADMIN/elsewhere.example"))
        Assert.Contains(":: General Error: Failed to register Store Events", Run("00", "CORP", "admin", "Secret#1"))
    End Sub

    <Fact>
    Public Sub UpgradeMovesTheOldValuesAndPrefsAndRenamesTheOldGroup()
        ' The old product's key holds one value, which the upgrade must move and then delete.
        Dim oldKey As String = Path.Combine(Home, "registry/LocalMachine/software/galvolix")
        Directory.CreateDirectory(Path.Combine(oldKey, "spamassassin enterprise"))
        File.WriteAllText(Path.Combine(oldKey, "spamassassin enterprise/values.xml"), "<values><value name=""ADServer"" type=""string"">MAIL01</value></values>")
        Dim oldRules As String = Path.Combine(Home, "old/Rules")
        ' The old install's rules path is added to the current values by inserting it before the
        ' closing tag.
        File.WriteAllText(Path.Combine(Home, "registry/LocalMachine/software/network associates/spamkiller esb/values.xml"),
            RegistryValues().Replace("</values>", "<value name=""OldRulesPath"" type=""string"">" & oldRules & "</value></values>"))
        Directory.CreateDirectory(Path.Combine(oldRules, "users/alice"))
        File.WriteAllText(Path.Combine(oldRules, "users/alice/user_prefs"), "whitelist_from bob@example.com" & vbLf)
        ' An old group with one member, which must be renamed rather than recreated.
        AddToDirectory("dn: CN=SpamAssassin Users," & Users & vbLf & "objectClass: top" & vbLf & "objectClass: group" & vbLf &
            "cn: SpamAssassin Users" & vbLf & "sAMAccountName: SpamAssassin Users" & vbLf & "member: CN=Alice Archer," & Users & vbLf)

        Dim log As String = Run("00", "CORP", "admin", "Secret#1")

        Assert.Contains(":: Upgrade detected", log)
        Assert.False(Directory.Exists(oldKey))
        Assert.Contains("<value name=""ADServer""" & vbLf & "type=""string"">MAIL01</value>", RegistryValues())
        ' The prefs file is carried over unchanged into this home's rules folder.
        Assert.Equal("whitelist_from bob@example.com" & vbLf, Read("rules/users/alice/user_prefs"))
        Assert.Contains(":: Old users migrated to new group", log)
        Dim ldif As String = Read("directory.ldif")
        Assert.DoesNotContain("SpamAssassin Users", ldif)
        ' Cuts the new group's entry from its dn up to the next blank line, so the checks below
        ' cannot match another entry.
        Dim group As String = ldif.Substring(ldif.IndexOf("dn: CN=SpamKiller Users," & Users & vbLf))
        group = group.Substring(0, group.IndexOf(vbLf & vbLf))
        ' The check is case-sensitive, so it pins the "SAMAccountName" spelling written for the
        ' renamed group, which differs from the spelling in the old entry.
        For Each line In {"cn: SpamKiller Users", "SAMAccountName: SpamKiller Users", "member: CN=Alice Archer," & Users}
            ' The leading line feed makes each check match the start of a whole line.
            Assert.Contains(vbLf & line, group)
        Next
        Assert.Contains(":: Component installation finished", log)
    End Sub

    <Theory>
    <InlineData(510, True)>
    <InlineData(511, False)>
    Public Sub MoreThanMaxUsersMailboxesOnThisServerStopTheInstall(ByVal mailboxes As Integer, ByVal installs As Boolean)
        ' The seed holds 3 mailboxes on MAIL01; one more user on another server does not count.
        For i As Integer = 4 To mailboxes + 1
            ' Entries 4 up to mailboxes go on MAIL01 and the last one, mailboxes + 1, goes on
            ' MAIL02. For 510 that is 3 + 507 = 510 on MAIL01; for 511 it is 511, one above the
            ' limit.
            Dim server As String = If(i <= mailboxes, "MAIL01", "MAIL02")
            AddToDirectory("dn: CN=User " & i & "," & Users & vbLf & "objectClass: user" & vbLf & "objectCategory: CN=Person,CN=Schema,CN=Configuration,DC=corp,DC=example,DC=com" & vbLf &
                "mailNickname: user" & i & vbLf & "homeMDB: CN=Mailbox Store (" & server & ")" & vbLf & "msExchHomeServerName: /o=Example/cn=Servers/cn=" & server & vbLf)
        Next

        Dim log As String = Run("00", "CORP", "admin", "Secret#1")

        ' The mailbox count is logged only when the install goes on.
        Assert.Equal(installs, log.Contains(":: Found " & mailboxes & " mailboxes on MAIL01"))
        Assert.Equal(installs, log.Contains(":: Component installation finished"))
        Assert.Equal(Not installs, log.Contains(":: General Error: Too many users"))
        ' No catalog file is written when the user limit stops the install, so the limit is
        ' checked before the application is added.
        Assert.Equal(installs, File.Exists(Path.Combine(Home, "complus")))
    End Sub

    ''' <summary>
    ''' Answers the account window as a user would: the details and OK, then the close box once a
    ''' message box has rejected them. Gives what GetUserInfo returns and hands back.
    ''' </summary>
    Private Function AskAccount(ByVal password As String) As String
        Dim window As New UserPasswordForm, user As String = Nothing, pass As String = Nothing, domain As String = Nothing
        Dim sent As Boolean = False, rejected As Boolean = False
        ' The timer runs on the test's thread and ticks inside the modal loop that GetUserInfo
        ' starts, so it can fill the window and answer its boxes.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' Any other modal, visible form is taken to be a message box from the window.
                Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot window AndAlso f.Modal AndAlso f.Visible)
                If box IsNot Nothing Then
                    ' A box that appears after the details were sent means they were rejected. One
                    ' that appears earlier, such as during Load, is just dismissed.
                    rejected = sent
                    box.DialogResult = DialogResult.OK
                ElseIf rejected Then
                    rejected = False
                    ' The tick after a rejection closes the window through its close box, as a
                    ' user giving up would.
                    window.Close()
                ElseIf Not sent AndAlso window.Visible Then
                    sent = True
                    window.DomainText.Text = "CORP"
                    window.UsernameText.Text = "admin"
                    window.PasswordText.Text = password
                    ' BeginInvoke runs the click after this tick returns, so any message box it
                    ' opens starts its own loop outside this handler.
                    window.BeginInvoke(New MethodInvoker(AddressOf window.OKButton.PerformClick))
                End If
            End Sub
        ' The window offers the login as DOMAIN\user; a login without a domain fails its Load and it opens blank.
        Dim ignore As New Threading.ThreadExceptionEventHandler(Sub(s, e) Return)
        ' Routes an exception thrown on the UI thread during the window's Load to this empty
        ' handler instead of the default error dialog.
        AddHandler Application.ThreadException, ignore
        timer.Start()
        Try
            Return window.GetUserInfo(user, pass, domain) & " " & domain & "\" & user & " " & pass
        Finally
            ' Neither the timer nor the handler may outlive the call, or they would answer or
            ' swallow events belonging to later tests.
            timer.Dispose()
            RemoveHandler Application.ThreadException, ignore
        End Try
    End Function

    <Fact>
    Public Sub TheAccountWindowGivesOnlyVerifiedDetails()
        ' A rejected password keeps the window open, and its close box then cancels as Cancel does.
        Assert.Equal("False CORP\ Wrong", AskAccount("Wrong"))
        Assert.Equal("True CORP\admin Secret#1", AskAccount("Secret#1"))
    End Sub

    <Fact>
    Public Sub UninstallLeavesNoApplicationRegistrationOrSmtpBinding()
        ' Installs first, so the registrations, catalog entries and SMTP binding exist to be
        ' removed.
        Run("00", "CORP", "admin", "Secret#1")
        Dim registrations = {"SpamKillerNewMailEvent", "SpamKillerNewContactEvent"}.Select(Function(n) Path.Combine(Home, StoreEvents, n))
        Assert.All(registrations, Sub(f) Assert.True(File.Exists(f)))
        ' The site's own application stands before ours in the catalog: both go.
        File.WriteAllText(Path.Combine(Home, "complus"), "Applications" & vbTab & vbTab & "Name=IIS-{Default Web Site//Root/spamkiller}" & vbTab & "ID={0A1B2C3D-0000-0000-0000-000000000002}" & vbLf & Read("complus"))

        ' "/u" runs the uninstall, with no account arguments.
        Run("/u")

        ' Both applications go, leaving the catalog with nothing but whitespace at most.
        Assert.Equal("", Read("complus").Trim())
        Assert.Contains("shutdown SpamKiller ESB", Read("complus.log"))
        Assert.All(registrations, Sub(f) Assert.False(File.Exists(f)))
        Assert.Equal("", Read("smtpbindings").Trim())
    End Sub
End Class
