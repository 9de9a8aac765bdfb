' A counting semaphore built on Monitor over the instance. P waits until the count is positive and
' then decrements it; v increments it and wakes all waiters, which recheck the count in their
' loop. If a single wait exceeds SPAM_CLIENT_TIMEOUT, P releases the monitor and throws without
' taking a slot.
Imports System.Threading

Public Class Semaphore
    Private count As Integer
    Public Sub New(ByVal c As Integer)
        count = c
    End Sub
    Public Sub P()
        LogMessage("Aquiring semaphore count = " & count, DEBUG_LEVEL)
        Monitor.Enter(Me)
        Do While (count <= 0)
            LogMessage("Waiting for semaphore", DEBUG_LEVEL)
            If Not Monitor.Wait(Me, SPAM_CLIENT_TIMEOUT) Then
                Monitor.Exit(Me)
                LogMessage("Error aquiring spamc lock surpassed timeout. Restarting application.", ERROR_LEVEL)
                Throw New Exception("Error aquiring spamc lock surpassed timeout. Application may need to be restarted.")
            End If
        Loop
        count = count - 1
        LogMessage("Semaphore aquired count = " & count, DEBUG_LEVEL)
        Monitor.Exit(Me)
    End Sub
    Public Sub v()
        Monitor.Enter(Me)
        count = count + 1
        LogMessage("Releasing semaphore count = " & count, DEBUG_LEVEL)
        Monitor.PulseAll(Me)
        Monitor.Exit(Me)
    End Sub
End Class
