' Holds one store item's text, URL, record and user, and classifies the item by its DAV content
' class as a message or a contact.
Imports ADODB
Imports interop.activeds
Imports Record = ADODB.Record

Public Class MessageInfo
    Public MessageText As String
    Public ContentType As String
    Public bstrUrl As String
    Public recItem As Record
    Public username As String
    Public user As IADsUser

    Public Function SetRecItem(ByRef ri As Record)
        recItem = ri
        Try
            ' Any failure reading this field yields "Unknown", so IsMessage and IsContact both
            ' return false.
            ContentType = CType(recItem.Fields("DAV:contentclass").Value, String)
        Catch
            ContentType = "Unknown"
        End Try
    End Function

    Public Function IsMessage() As Boolean
        If ContentType = "urn:content-classes:message" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsContact() As Boolean
        If ContentType = "urn:content-classes:person" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
