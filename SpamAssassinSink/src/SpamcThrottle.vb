Imports System.Threading

Public Class SpamcThrottle
    Private myspamc As interop.spamc.ISpamClient
    Private mymsginfo As MessageInfo
    Private myreport As interop.spamc.ISpamReport
    Private myerror As Exception
    Public Sub New(ByRef spamc As interop.spamc.ISpamClient, ByRef mi As MessageInfo, ByRef report As interop.spamc.ISpamReport)
        myspamc = spamc
        mymsginfo = mi
        myreport = report
    End Sub
    Public Sub ProcessMessage()
        Dim th As New Threading.Thread(AddressOf ProcessMessageWorker)
        ' The lock is taken before Start. The worker's PulseAll then cannot run until Wait
        ' releases the lock, so the signal is never missed.
        Monitor.Enter(myspamc)
        th.Start()
        ' If the worker does not finish within SPAM_CLIENT_THROTTLE, it is aborted and the caller
        ' gets an exception.
        If Not Monitor.Wait(myspamc, SPAM_CLIENT_THROTTLE) Then
            Monitor.Exit(myspamc)
            LogMessage("Timeout waiting for interop.spamc. Aborting thread.", ERROR_LEVEL)
            th.Abort()
            Throw New Exception("ProcessMessage spamc timeout: " & mymsginfo.MessageText)
        End If
        Monitor.Exit(myspamc)
        ' A scan that failed fails the caller too, instead of leaving it an unfilled report.
        If Not myerror Is Nothing Then Throw New Exception("ProcessMessage spamc failed: " & myerror.Message, myerror)
    End Sub
    Private Sub ProcessMessageWorker()
        Try
            LogMessage("Calling interop.spamc.ProcessMessage", DEBUG_LEVEL)
            Dim t As PTimer = timer.StartTimer("ProcessMessage")
            myspamc.ProcessMessage(mymsginfo.MessageText, mymsginfo.username, CType(myreport, interop.spamc.SpamReport))
            t.StopTimer()
            LogMessage("ProcessMessage returned.", DEBUG_LEVEL)
        Catch ex As Exception
            myerror = ex
        End Try
        ' The Catch above keeps the error for the waiting thread and makes sure that thread is
        ' always woken, even when ProcessMessage throws.
        Monitor.Enter(myspamc)
        Monitor.PulseAll(myspamc)
        Monitor.Exit(myspamc)
    End Sub
End Class
