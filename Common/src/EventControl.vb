' Reads and switches the Enabled flag of one store event registration kept in each mailbox store's
' GlobalEvents folder. GetStoreGuids walks the server's storage groups and mailbox stores through
' CDOEXM and turns each store's objectGUID bytes into GUID text with TranslateGuid. GetEvent
' builds an exoledb path from one such GUID and opens the registration record on an ADODB
' connection supplied by the caller. Registry values read through RegKey can override the
' directory server and the mail domain. Callers must close both the record and the connection that
' GetEvent opened.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports ADODB
Imports CDOEXM
Imports interop.SEOLib

''' <summary>
''' The fixed Guid attributes keep the COM identity of the interface and class the same across
''' builds.
''' </summary>
<Guid("5eed070c-8bf3-3021-8db0-3fe24ce4307c")> _
Public Interface IEventControl
    ''' <summary>
    ''' Declared without an As clause, so it returns Object, which matches the implementing method's
    ''' signature.
    ''' </summary>
    Function SetEventStatus(ByVal Enabled As Boolean)
    Function GetEventStatus() As Boolean
End Interface

<Guid("dbc7ebe1-bab0-3788-9bba-9d045f652412")> _
Partial Public Class EventControl
    Implements IEventControl

    ''' <summary>
    ''' Name of the field on the event registration record that holds its on/off state;
    ''' GetEventStatus reads it and SetEventStatus writes it.
    ''' </summary>
    Private PROP_ENABLED = "http://schemas.microsoft.com/exchange/events/Enabled"

    ''' <summary>
    ''' Opened read-only once per instance, when the object is created, so the whole key chain must
    ''' exist at that time; it supplies the optional ADServer and EmailDomain values.
    ''' </summary>
    Private RegKey As Microsoft.Win32.RegistryKey = _
    Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Network Associates").OpenSubKey("SpamKiller ESB")

    Private Const GUID_SourceType = "{fb65c4dc-e468-11d1-aa67-00c04fa345f6}"
    Private Const GUID_SmtpSource = "{1b3c0666-e470-11d1-aa67-00c04fa345f6}"
    Private Const catidSmtpOnArrival = "{FF3CAA23-00B9-11d2-9DFB-00C04FA322BA}"

    ''' <summary>
    ''' Hex returns uppercase digits with no leading zero, so single digits are padded to keep two
    ''' characters per byte, e.g. 10 -&gt; "A" -&gt; "0A".
    ''' </summary>
    Private Function ByteToHex(ByVal b As Byte) As String
        Dim hbyte As String
        hbyte = Hex(b)
        If hbyte.Length = 1 Then
            hbyte = "0" & hbyte
        End If
        Return hbyte
    End Function

    ''' <summary>
    ''' Needs at least 16 bytes. The first three groups are stored little-endian and are emitted in
    ''' reverse byte order, with no braces; bytes 00..0F give
    ''' "03020100-0504-0706-0809-0A0B0C0D0E0F".
    ''' </summary>
    Private Function TranslateGuid(ByVal guid As Byte()) As String
        Dim str As String
        Dim i As Integer

        For i = 3 To 0 Step -1
            str = str & ByteToHex(guid(i))
        Next
        str = str & "-"

        For i = 5 To 4 Step -1
            str = str & ByteToHex(guid(i))
        Next
        str = str & "-"

        For i = 7 To 6 Step -1
            str = str & ByteToHex(guid(i))
        Next
        str = str & "-"

        ' The last eight bytes keep their stored order.
        For i = 8 To 9 Step +1
            str = str & ByteToHex(guid(i))
        Next
        str = str & "-"

        For i = 10 To 15 Step +1
            str = str & ByteToHex(guid(i))
        Next

        Return str
    End Function

    ' Get the GUIDs for the mailbox stores 
    Private Function GetStoreGuids() As ArrayList
        Dim ds As IDataSource2
        Dim Guids As New ArrayList
        Dim ESrv As ExchangeServer = New ExchangeServerClass
        ' One storage group object and one mailbox store object are reused, and each
        ' DataSource.Open rebinds them to the next item.
        Dim sg As New StorageGroupClass
        Dim mdb As New MailboxStoreDBClass
        Dim eDb, objSg, guid, objEDb As Object
        Dim ADServer As String

        ' Binds to the server named by the ADServer registry value, falling back to this
        ' computer's name.
        ds = CType(ESrv, IDataSource2)
        ADServer = RegKey.GetValue("ADServer", Environ("COMPUTERNAME"))
        ds.Open(ADServer)

        Try
            For Each objSg In ESrv.StorageGroups
                sg.DataSource.Open(objSg)
                For Each objEDb In sg.MailboxStoreDBs
                    mdb.DataSource.Open(objEDb)
                    ' GetInfo loads the bound object's properties so that objectGUID can be read
                    ' as a byte array.
                    eDb = GetObject(mdb.SourceURL)
                    eDb.Getinfo()
                    Guids.Add(TranslateGuid(eDb.get("objectGUID")))
                Next
            Next
        Catch
            ' Any failure during enumeration is replaced by this generic exception, so the
            ' original error is not passed on.
            Throw New Exception("Unable to get mailstore guids")
        End Try
        Return Guids
    End Function 'GetStoreGuids

    Public Function GetEventStatus() As Boolean Implements IEventControl.GetEventStatus
        Dim GuidList As Object = GetStoreGuids()
        Dim obj As Object
        Dim enabled As Boolean
        Dim cnn As New ADODB.Connection
        ' Only the first store's record is checked, and an empty list throws here. If the record
        ' fails to open, GetEvent has already closed the connection.
        obj = GetEvent(cnn, CStr(GuidList(0)))
        Try
            enabled = obj.Fields(PROP_ENABLED).Value
        Finally
            ' The record is closed before its connection, even when the field read fails.
            obj.Close()
            cnn.Close()
        End Try
        Return enabled
    End Function

    ' Set the state of both the MailboxStoreTransportEventSink
    ' and the SMTP event sink
    Public Function SetEventStatus(ByVal Enabled As Boolean) As Object Implements IEventControl.SetEventStatus
        Dim GuidList As Object = GetStoreGuids()
        Dim obj, evt As Object
        Dim cnn As New ADODB.Connection
        ' One connection object is reused: GetEvent opens it on each pass and it is closed at the
        ' end of the pass, so the next Open succeeds.
        For Each obj In GuidList
            evt = GetEvent(cnn, CType(obj, String))
            evt.Fields(PROP_ENABLED).Value = Enabled
            ' Commits the changed flag to the store; without it, Close discards the assignment.
            evt.Fields.Update()
            evt.Close()
            cnn.Close()
        Next

        ' Set the state of the SMTP stuff
        SetSMTPEvent(Enabled)

    End Function

    ''' <summary>
    ''' Domain DNS name of the local computer; used when no EmailDomain registry value is set.
    ''' </summary>
    Private Function DnsName() As String
        Dim ads As New interop.activeds.ADSystemInfo
        Return ads.DomainDNSName
    End Function

    ''' <summary>
    ''' The caller owns the opened connection and must close it. A record that fails to open
    ''' closes it here.
    ''' </summary>
    Private Function GetEvent(ByRef c As ADODB.Connection, ByVal Guid As String) As ADODB.Record
        Dim AD_Domain As Object
        AD_Domain = RegKey.GetValue("EmailDomain", DnsName())
        Dim path As Object = "file://./backofficestorage/ADMIN/" & AD_Domain & "/MBX/SystemMailbox{" & Guid & "}/StoreEvents/GlobalEvents"
        c.Provider = "exoledb.datasource"
        c.ConnectionString = path
        c.Open()
        Dim rec As New ADODB.Record
        Try
            ' adFailIfNotExists only opens an existing registration and never creates one. On
            ' failure the connection is closed and Throw rethrows the original exception.
            rec.Open(path + "/" & "SpamKillerNewMailEvent",
                    c,
                    ConnectModeEnum.adModeReadWrite, RecordCreateOptionsEnum.adFailIfNotExists, RecordOpenOptionsEnum.adOpenRecordUnspecified, "", "")
        Catch
            c.Close()
            Throw
        End Try

        Return rec
    End Function
End Class
