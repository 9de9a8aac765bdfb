' A COM-registered Exchange store event sink. Registration is only logged and deletions are
' ignored. Synchronous saves whose lFlags include the 16777216 bit go to ProcessBeginSave, and a
' False result aborts the save through pEventInfo.Abort. Errors are logged with their stack trace
' and not rethrown, so a failure in processing doesn't abort the save.
Imports ADODB
Imports CDO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports SpamAssassinSink.EventHandlerModule

<Guid("3A2773E5-49B3-3CB9-A3E0-CD78CD9E7685"), _
    ProgId("SpamAssassinEnterprise.NewMailSink")> _
Public Class SpamAssassinNewMailSink
    Implements interop.exoledb.IExStoreSyncEvents, interop.exoledb.ICreateRegistration

    Function ICreateRegistration_Register(ByVal pEventInfo As interop.exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) As Integer Implements interop.exoledb.ICreateRegistration.Register
        LogMessage("OnRegister: " & bstrURLItem, INFO_LEVEL)
    End Function

    Private Sub OnSyncSave(ByVal pEventInfo As interop.exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements interop.exoledb.IExStoreSyncEvents.OnSyncSave
        Try
            If (lFlags And 16777216) > 0 Then
                If Not ProcessBeginSave(pEventInfo, bstrURLItem, lFlags) Then
                    pEventInfo.Abort(1)
                End If
            End If
        Catch
            LogMessage("OnSyncSave Fail: " & Err.Number & vbTab & Err.Description & " : " & bstrURLItem, ERROR_LEVEL)
            LogMessage(Err.GetException.StackTrace, ERROR_LEVEL)
        End Try
    End Sub

    Private Sub OnSyncDelete(ByVal pEventInfo As interop.exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements interop.exoledb.IExStoreSyncEvents.OnSyncDelete
    End Sub

End Class
