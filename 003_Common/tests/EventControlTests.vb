Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class EventControlTests
    Private Const StoreEvents As String = "store/ADMIN/example.com/MBX/SystemMailbox{3F2B8C61-5D4E-4A7B-9C1D-2E6F8A0B4C17}/StoreEvents/GlobalEvents"
    Private ReadOnly Home As String = StubsHome.Fresh()

    Public Sub New()
        ' As the installer leaves it: the e-mail domain that the store registrations were made under.
        Registry.LocalMachine.CreateSubKey("Software\Network Associates\SpamKiller ESB").SetValue("EmailDomain", "example.com")
    End Sub

    Private Sub Register(ByVal enabled As Boolean)
        File.WriteAllText(Path.Combine(Home, StoreEvents, "SpamKillerNewMailEvent"),
            "contentclass: urn:content-class:storeeventreg" & vbCrLf & "Enabled: " & enabled & vbCrLf & vbCrLf)
    End Sub

    Private Function Registration() As String
        Return File.ReadAllText(Path.Combine(Home, StoreEvents, "SpamKillerNewMailEvent"))
    End Function

    Private Function SmtpBinding() As String
        Return File.ReadAllText(Path.Combine(Home, "smtpbindings"))
    End Function

    <Fact>
    Public Sub GetEventStatusReadsTheStoreRegistration()
        Register(False)
        Assert.False(New Common.EventControl().GetEventStatus())
        Register(True)
        Assert.True(New Common.EventControl().GetEventStatus())
    End Sub

    <Fact>
    Public Sub SetEventStatusSwitchesTheRegistrationAndTheSmtpBinding()
        Register(True)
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
        Assert.ThrowsAny(Of Exception)(Function() New Common.EventControl().GetEventStatus())
    End Sub
End Class
