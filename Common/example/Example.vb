''' <summary>
''' Reads the store event sink's status through EventControl, switches it, and reads it again.
''' </summary>
Module Example
    Sub Main()
        Dim control As New Common.EventControl
        Dim enabled As Boolean = control.GetEventStatus()
        Console.WriteLine("Spam filtering is " & IIf(enabled, "on", "off"))
        control.SetEventStatus(Not enabled)
        Console.WriteLine("Switched: spam filtering is now " & IIf(control.GetEventStatus(), "on", "off"))
    End Sub
End Module
