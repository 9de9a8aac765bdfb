''' <summary>
''' The statistics EventHandlerModule counts, as the type codes PerfMonitor.IncPerf takes.
''' </summary>
Public Enum InstantPerf
    ProcessedInInbox = PerfMonitor.mailsProcessed
    SpamLevelFlaggedInSubject = PerfMonitor.spamsFound
    SubjectRewrittenForSpam = PerfMonitor.subjectsChanged
    MailMovedToUser = PerfMonitor.movedToUser
    MailMovedToSys = PerfMonitor.movedToSystem
End Enum
