Imports interop.SEOLib

Partial Public Class EventControl

    ''' <summary>
    ''' Sets the enabled state of the SMTP OnArrival binding named SMTP_EVENT_DISPLAY_NAME on the
    ''' first SMTP virtual server's event source, and saves it.
    ''' </summary>
    Private Sub SetSMTPEvent(ByVal Enabled As Boolean)
        Dim eventManager As New CEventManager
        Dim eventUtil As New CEventUtil
        Dim eventSource As IEventSource = eventManager.SourceTypes.Item(GUID_SourceType).Sources.Item(eventUtil.GetIndexedGUID(GUID_SmtpSource, 1))
        Dim Binding As IEventBinding

        For Each Binding In eventSource.GetBindingManager.Bindings(catidSmtpOnArrival)
            If Binding.DisplayName = Strings.SMTP_EVENT_DISPLAY_NAME Then
                Binding.Enabled = Enabled
                Binding.Save()
            End If
        Next
    End Sub

End Class
