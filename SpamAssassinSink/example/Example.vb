''' <summary>
''' The Exchange store's part, and no more: lays a message into a user's Inbox, creates the sink by
''' its ProgId and hands it the save, as the store does for each saved item.
''' Usage: Example.exe user message.eml
''' </summary>
Module Example
    Sub Main(ByVal args() As String)
        Dim url As String = "file://./backofficestorage/example.com/MBX/" & args(0) & "/Inbox/" & IO.Path.GetFileName(args(1))
        IO.File.Copy(args(1), Stubs.StoreItem.PathOf(url), True)
        Console.WriteLine("Saved " & url)

        Dim sink As interop.exoledb.IExStoreSyncEvents = CreateObject("SpamAssassinEnterprise.NewMailSink")
        Dim info As New interop.exoledb.StoreEventInfo(url)
        ' A new message delivered into a folder: EVT_SYNC_BEGIN (&H1000000), EVT_IS_DELIVERED (8), EVT_NEW_ITEM (1).
        sink.OnSyncSave(info, url, &H1000009)
        Console.WriteLine("OnSyncSave returned; the save " & IIf(info.Aborted, "was aborted", "goes on"))

        ' The sink's module keeps a thread running, so the host ends its process itself.
        End
    End Sub
End Module
