''' <summary>
''' Gathers elapsed-time statistics per label. StartTimer finds or creates a TimerLog in a shared
''' Hashtable and returns a PTimer that records the start tick. PTimer.StopTimer feeds the elapsed
''' ticks back into that TimerLog. GetTimer and GetTimers render one or all logs as text, with times
''' shown in seconds.
''' </summary>
Public Class PerformanceTimer

#Region "Public Methods"


    Public Function StartTimer(ByVal [label] As String) As PTimer
        Dim te As TimerLog = CType(timers(label), TimerLog)
        If te Is Nothing Then
            te = New TimerLog([label])
            Try
                ' A failed Add, such as a duplicate label, is swallowed, and the new log is still
                ' used for this timer.
                timers.Add([label], te)
            Catch
            End Try
        End If
        Dim t As New PTimer(te)
        Return t
    End Function

    Public Function [GetTimer](ByVal [label] As String) As String
        Dim te As TimerLog = CType(timers(label), TimerLog)
        If te Is Nothing Then
            Return "Timer not found."
        End If
        Return te.ToString()
    End Function

    Public Function GetTimers() As String
        Dim rt As String = ""
        Dim e As TimerLog
        For Each e In timers.Values
            rt &= e.ToString() & vbCrLf
        Next
        Return rt
    End Function

#End Region

#Region "Private Declarations"

        Private timers As New Hashtable()

#End Region

#Region "Nested type: TimerLog"

    Public Class TimerLog

        Dim avg As Long
        Dim count As Integer
        Dim label As String
        Dim max As Long
        Dim min As Long

        Public Sub New(ByVal l As String)
            label = l
            count = 0
            max = min = avg = 0
        End Sub

        Public Sub LogTime(ByVal time As Long)
            ' Timers of one label stop on several worker threads.
            SyncLock Me
                If time > max Then
                    max = time
                End If
                ' A min of 0 counts as unset, so the first logged time becomes the minimum.
                If time < min Or min = 0 Then
                    min = time
                End If
                ' Running mean: count 2, avg 10 and time 40 give (2*10+40)/3 = 20, stored back as
                ' a Long.
                avg = (CDbl((count * avg + time)) / (count + 1))
                count += 1
            End SyncLock
        End Sub

        Public Overrides Function ToString() As String
            ' A tick is 100 ns, so dividing by 10,000,000 turns ticks into seconds.
            Return (label & ": avg = " & avg / 10000000 & ", count = " & count & ", max = " & max / 10000000 & ", min = " & min / 10000000)
        End Function

    End Class

#End Region

End Class

Public Class PTimer

#Region "Constructors"

    Public Sub New(ByRef te As PerformanceTimer.TimerLog)
        entry = te
        Me.start = DateTime.Now.Ticks
    End Sub

#End Region

#Region "Public Methods"

    Public Sub StopTimer()
        ' Elapsed DateTime ticks since construction; length stays readable after the call.
        length = DateTime.Now.Ticks - start
        entry.LogTime(length)
    End Sub

#End Region

#Region "Public Declarations"

    Public length As Long

#End Region

#Region "Private Declarations"

    Private start As Long
    Private entry As PerformanceTimer.TimerLog

#End Region
End Class
