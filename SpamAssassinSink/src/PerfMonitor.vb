' Tracks five mail-handling statistics: mails processed, spam found, subjects changed, and moves
' to the user and system junk folders. Each one is kept twice, as a writable performance counter
' in one category and as an integer total stored in the registry. The constructor loads each total
' from RegKey, defaulting to 0, and opens the counters. IncPerf then maps a type code to one
' counter, its registry value name and its cached total, and Inc bumps all three. Totals therefore
' persist across restarts, while the performance counters show live activity.
#Region "Imports"

Imports System
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports SpamAssassinSink.EventHandlerModule

#End Region

Public Class PerfMonitor

#Region "Private Declarations"

    Const SE_PERFORMANCE_CATEGORY As String = "SpamKiller ESB"

    Const MOVED_TO_USER_COUNTER_STRING As String = "Moved to User Junk Folder"
    Const MOVED_TO_SYSTEM_COUNTER_STRING As String = "Moved to System Junk Folder"
    Const SUBJECTS_CHANGED_COUNTER_STRING As String = "Subjects Changed"
    Const SPAM_FOUND_COUNTER_STRING As String = "Spam Found"
    Const MAILS_PROCESSED_COUNTER_STRING As String = "Mails Processed"

    Dim mailsProcessedCount As Integer
    Dim spamsFoundCount As Integer
    Dim subjectsChangedCount As Integer
    Dim movedToUserCount As Integer
    Dim movedToSystemCount As Integer

    'PerformanceCounters
    Dim MovedToUserJunkPerfCounter As PerformanceCounter
    Dim MovedToSystemJunkPerfCounter As PerformanceCounter
    Dim MailsProcessedPerfCounter As PerformanceCounter
    Dim SubjectsChangedPerfCounter As PerformanceCounter
    Dim SpamFoundPerfCounter As PerformanceCounter

#End Region

#Region "Public Consts"

    ''' <summary>
    ''' These are the type codes IncPerf accepts; any other value matches no Case and does nothing.
    ''' </summary>
    Public Const mailsProcessed As Integer = 1
    Public Const spamsFound As Integer = 2
    Public Const subjectsChanged As Integer = 3
    Public Const movedToUser As Integer = 4
    Public Const movedToSystem As Integer = 5

#End Region

#Region "Constructor"


    Public Sub New()

        LogMessage("InitPerf", DEBUG_LEVEL)
        ' Resets RestartMailsProcessed to 0 and reads MSG_RESTART_LIMIT from the registry, passing
        ' DEFAULT_MSG_RESTART as the default.
        RestartMailsProcessed = 0
        MSG_RESTART_LIMIT = RegKey.GetValue(MSG_RESTART_KEY_NAME, DEFAULT_MSG_RESTART)

        'init from registry
        mailsProcessedCount = RegKey.GetValue("mails_processed_stat", 0)
        spamsFoundCount = RegKey.GetValue("spams_found_stat", 0)
        subjectsChangedCount = RegKey.GetValue("subjects_changed_stat", 0)
        movedToUserCount = RegKey.GetValue("moved_to_user_stat", 0)
        movedToSystemCount = RegKey.GetValue("moved_to_system_stat", 0)

        'init performanceCounters
        MovedToUserJunkPerfCounter = New PerformanceCounter(SE_PERFORMANCE_CATEGORY, MOVED_TO_USER_COUNTER_STRING, False)
        MovedToSystemJunkPerfCounter = New PerformanceCounter(SE_PERFORMANCE_CATEGORY, MOVED_TO_SYSTEM_COUNTER_STRING, False)
        MailsProcessedPerfCounter = New PerformanceCounter(SE_PERFORMANCE_CATEGORY, MAILS_PROCESSED_COUNTER_STRING, False)
        SubjectsChangedPerfCounter = New PerformanceCounter(SE_PERFORMANCE_CATEGORY, SUBJECTS_CHANGED_COUNTER_STRING, False)
        SpamFoundPerfCounter = New PerformanceCounter(SE_PERFORMANCE_CATEGORY, SPAM_FOUND_COUNTER_STRING, False)

    End Sub

#End Region

#Region "PerfMon Inc"

    Public Function IncPerf(ByVal type As Integer)
        Select Case type
            Case mailsProcessed
                Inc(MailsProcessedPerfCounter, "mails_processed_stat", mailsProcessedCount)
            Case spamsFound
                Inc(SpamFoundPerfCounter, "spams_found_stat", spamsFoundCount)
            Case subjectsChanged
                Inc(SubjectsChangedPerfCounter, "subjects_changed_stat", subjectsChangedCount)
            Case movedToUser
                Inc(MovedToUserJunkPerfCounter, "moved_to_user_stat", movedToUserCount)
            Case movedToSystem
                Inc(MovedToSystemJunkPerfCounter, "moved_to_system_stat", movedToSystemCount)
        End Select

    End Function

    ''' <summary>
    ''' cachedVal is ByRef, so the field IncPerf passes is itself updated. For example,
    ''' spamsFoundCount 41 becomes 42, and 42 is written under spams_found_stat.
    ''' </summary>
    Private Function Inc(ByRef pc As PerformanceCounter, ByVal regCat As String, ByRef cachedVal As Integer)
        ' A performance counter failure is only logged, so the registry total below is still
        ' incremented and saved.
        Try
            If Not pc Is Nothing Then
                pc.Increment()
            End If
        Catch
            LogMessage("Error in performance increment: " & Err.Description & ":" & Err.GetException().StackTrace, INFO_LEVEL)
        End Try
        cachedVal = cachedVal + 1
        RegKey.SetValue(regCat, cachedVal)
    End Function

#End Region

End Class
