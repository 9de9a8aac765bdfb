Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class EventControlTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from its own fresh stubs
    ''' home with no registration written yet.
    ''' </summary>
    Private ReadOnly Home As String = StubsHome.Fresh()

    ''' <summary>
    ''' This runs before each test because the registry is shared across the run, and another test
    ''' class may have deleted or rewritten this key.
    ''' </summary>
    Public Sub New()
        ' As the installer leaves it: the e-mail domain that the store registrations were made under.
        Registry.LocalMachine.CreateSubKey("Software\Network Associates\SpamKiller ESB").SetValue("EmailDomain", "example.com")
    End Sub

    Private Function Registration() As String
        Return File.ReadAllText(Path.Combine(Home, StoreEvents, "SpamKillerNewMailEvent"))
    End Function

    Private Function SmtpBinding() As String
        Return File.ReadAllText(Path.Combine(Home, "smtpbindings"))
    End Function

    <Fact>
    Public Sub GetEventStatusReadsTheStoreRegistration()
        ' Register overwrites the same registration file, so each call flips the state that a new
        ' EventControl reads back.
        Register(Home, False)
        Assert.False(New Common.EventControl().GetEventStatus())
        Register(Home, True)
        Assert.True(New Common.EventControl().GetEventStatus())
    End Sub

    <Fact>
    Public Sub SetEventStatusSwitchesTheRegistrationAndTheSmtpBinding()
        Register(Home, True)
        Dim control As New Common.EventControl
        control.SetEventStatus(False)
        Assert.Contains("Enabled: False", Registration())
        Assert.Contains("SpamKillerSMTPEventSink" & vbTab & "False", SmtpBinding())
        Assert.False(control.GetEventStatus())

        control.SetEventStatus(True)
        Assert.Contains("Enabled: True", Registration())
        Assert.Contains("SpamKillerSMTPEventSink" & vbTab & "True", SmtpBinding())
    End Sub

    <Fact>
    Public Sub AStoreWithoutTheRegistrationMakesGetEventStatusThrow()
        ' Nothing has been registered in this fresh home, so reading the status fails. Any
        ' exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() New Common.EventControl().GetEventStatus())
    End Sub
End Class
