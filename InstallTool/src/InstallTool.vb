' Installs or removes a mail-filtering add-on on an Exchange server. Main reads the command line
' or prompts for credentials, then Install runs a fixed sequence: upgrade migration, a
' mailbox-count check, the COM+ application and component, store GUID discovery, directory
' permission grants, performance counters, a directory group, store event registration and an IIS
' file setting. Uninstall removes the COM+ application and the event registrations. State passes
' between steps through module fields: the service account, the email domain, the GUID lists that
' InitGuids fills and the permission and event steps read, the Upgrade and Silent flags, and the
' registry key opened in Main. Log writes to the file opened by LogOpen and swallows every write
' failure, including on the uninstall path, where no log file is opened.
Imports System.IO

Imports COMAdmin = interop.comadmin
Imports ActiveDs = interop.activeds
Imports CDOEXM
Imports interop.seolib

Module InstallTool

    ''' <summary>
    ''' Highest mailbox count CheckNumberOfUsers accepts. A count above it throws and ends Install
    ''' before any COM+ or store change.
    ''' </summary>
    Const MAX_USERS = 510
    ''' <summary>
    ''' Byte limit written into the new-mail event criteria. Only messages smaller than 262144 bytes
    ''' (256 KiB) match.
    ''' </summary>
    Const MAX_MSG_SIZE = 262144
    ''' <summary>
    ''' Property names set on each store event registration item that RegEvent creates.
    ''' </summary>
    Const PROP_EVENTMETHOD = "http://schemas.microsoft.com/exchange/events/EventMethod"
    Const PROP_SINKCLASS = "http://schemas.microsoft.com/exchange/events/SinkClass"
    Const PROP_MATCHSCOPE = "http://schemas.microsoft.com/exchange/events/MatchScope"
    Const PROP_CRITERIA = "http://schemas.microsoft.com/exchange/events/Criteria"
    Const PROP_ENABLED = "http://schemas.microsoft.com/exchange/events/Enabled"
    Const GUID_SourceType = "{fb65c4dc-e468-11d1-aa67-00c04fa345f6}"
    ''' <summary>
    ''' Passed to GetIndexedGUID with index 1 to get the key of the SMTP event source instance whose
    ''' bindings UnRegSMTPEvent removes.
    ''' </summary>
    Const GUID_SmtpSource = "{1b3c0666-e470-11d1-aa67-00c04fa345f6}"
    ''' <summary>
    ''' Event category whose bindings UnRegSMTPEvent enumerates and removes.
    ''' </summary>
    Const catidSmtpOnArrival = "{FF3CAA23-00B9-11d2-9DFB-00C04FA322BA}"

    Dim user, pass, domain, emaild As String
    ''' <summary>
    ''' File number that LogOpen obtains from FreeFile. Until LogOpen runs it stays zero, and Log's
    ''' writes fail silently.
    ''' </summary>
    Dim LogHandle As Integer
    ''' <summary>
    ''' Opened writable in Main and closed at its end. Install path, rules paths, license, email
    ''' domain and ADServer values are read and written through it.
    ''' </summary>
    Dim RegKey As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' InitGuids appends store objectGUIDs here as hyphenated strings without braces. Entries are
    ''' never removed, so each call adds to what is already there.
    ''' </summary>
    Dim mailGuids As New ArrayList
    Dim folderGuids As New ArrayList
    ''' <summary>
    ''' CheckUpgrade sets this when the older release's registry key exists. CreateGroup then
    ''' renames the old group instead of creating a new one.
    ''' </summary>
    Dim Upgrade As Boolean = False
    ''' <summary>
    ''' True while credentials come from the command line. Main clears it when it shows the
    ''' credential form, which enables every message box and input box.
    ''' </summary>
    Dim Silent As Boolean = True

    ''' <summary>
    ''' Removes the web application and the add-on's own COM+ application from an already populated
    ''' collection. The removals stay pending until the caller calls SaveChanges.
    ''' </summary>
    Private Sub RemoveApplication(ByVal catalog As COMAdmin.COMAdminCatalog, ByVal applications As COMAdmin.COMAdminCatalogCollection)
        Try
            Dim msg As String
            Dim lengthApps As Integer
            Dim app As COMAdmin.COMAdminCatalogObject

            ' Walked from the end, so a removal shifts no entry that is still to be seen.
            For lengthApps = applications.Count - 1 To 0 Step -1
                app = applications.Item(lengthApps)
                If app.Name = "IIS-{Default Web Site//Root/spamkiller}" Then
                    ' The web application is marked deletable and saved before Remove, because the
                    ' catalog refuses to remove an application whose Deleteable property is false.
                    app.Value("Deleteable") = True
                    applications.SaveChanges()
                    applications.Remove(lengthApps)
                ElseIf app.Name = "SpamKiller ESB" Then
                    ' The running application is shut down before its entry is removed.
                    catalog.ShutdownApplication("SpamKiller ESB")
                    applications.Remove(lengthApps)
                    msg = "Removed Com+ Application"
                    Log(msg)
                End If
            Next
        Catch
            'Application does not exist
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the application's Components collection through the application's ID and reports
    ''' whether any component has exactly this ProgID. It returns False when the collection is
    ''' empty.
    ''' </summary>
    Private Function ComponentExists(ByVal applications As COMAdmin.COMAdminCatalogCollection, ByVal app As COMAdmin.COMAdminCatalogObject, ByVal progid As String) As Boolean
        ComponentExists = False
        Dim lengthApps As Integer
        Dim components As COMAdmin.COMAdminCatalogCollection = applications.GetCollection("Components", app.Value("ID"))
        components.Populate()

        For lengthApps = 0 To components.Count - 1
            Dim comp As COMAdmin.COMAdminCatalogObject = components.Item(lengthApps)
            If comp.Value("ProgID") = progid Then
                ComponentExists = True
                Dim msg As String = "Component " & comp.Value("ProgID") & " exists"
                Log(msg)
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Imports the sink component into the application by application name, then confirms it
    ''' through ComponentExists. A missing component throws, which ends Install through its Catch.
    ''' </summary>
    Private Sub CreateComponent(ByRef applications As COMAdmin.COMAdminCatalogCollection, ByRef catalog As COMAdmin.COMAdminCatalog, ByRef c As COMAdmin.COMAdminCatalogObject)
        Dim msg As String

        ' The name must match the one CreateApplication saved, and that save must already be
        ' committed for the import to find the application.
        catalog.ImportComponent("SpamKiller ESB", "SpamAssassinEnterprise.NewMailSink")
        applications.SaveChanges()

        If Not ComponentExists(applications, c, "SpamAssassinEnterprise.NewMailSink") Then
            msg = "Failed to install component: " & c.Value("ID")
            Log(msg)
            Throw New Exception("Failed to create component.")
        End If
        msg = "'SpamAssassinEnterprise.NewMailSink' component Installed"
        Log(msg)

    End Sub

    ''' <summary>
    ''' Rebuilds the COM+ application from scratch. Old copies are removed, a new application is
    ''' added and saved, and the component is imported into it.
    ''' </summary>
    Private Function CreateApplication()
        Dim catalog As New COMAdmin.COMAdminCatalog
        Dim applications As COMAdmin.COMAdminCatalogCollection = catalog.GetCollection("Applications")
        Dim application As COMAdmin.COMAdminCatalogObject
        Dim msg As String

        applications.Populate()

        ' Removals of old copies are committed by the same SaveChanges as the new application, so
        ' only one application with the name remains.
        RemoveApplication(catalog, applications)

        application = applications.Add

        With application
            .Value("Name") = "SpamKiller ESB"
            .Value("Authentication") = COMAdmin.COMAdminAuthenticationLevelOptions.COMAdminAuthenticationConnect
            ' The application runs as the service account. The password is stored in the catalog,
            ' so it must be updated there whenever the account's password changes.
            .Value("Identity") = domain & "\" & user
            .Value("Password") = pass
        End With

        ' Saved before CreateComponent, because ImportComponent finds the application by its name
        ' in the catalog.
        applications.SaveChanges()

        msg = "Com+ Application added"
        Log(msg)
        CreateComponent(applications, catalog, application)

    End Function

    ''' <summary>
    ''' Returns the same value as DnsName.
    ''' </summary>
    Private Function GetDomainDNSName() As String

        Dim adSysInfo As New ActiveDs.ADSystemInfo

        GetDomainDNSName = adSysInfo.DomainDNSName

    End Function

    Private Sub SetSecurityPermissions(ByVal guid As String)

        Dim config As ActiveDs.AccessControlEntry
        Dim ds As ActiveDs.IADsOpenDSObject
        Dim adobj As ActiveDs.IADs
        Dim sd As ActiveDs.IADsSecurityDescriptor
        Dim dacl As ActiveDs.IADsAccessControlList

        config = New ActiveDs.AccessControlEntry
        ds = GetObject("LDAP:")
        ' With Nothing as user and password, the bind uses the credentials of the process running
        ' the installer.
        adobj = ds.OpenDSObject("LDAP://<GUID=" & guid & ">", Nothing, Nothing, 1)
        sd = adobj.Get("ntSecurityDescriptor")
        dacl = sd.DiscretionaryAcl
        With config
            .AccessMask = 983551
            .AceType = ActiveDs.ADS_ACETYPE_ENUM.ADS_ACETYPE_ACCESS_ALLOWED
            .AceFlags() = 3
            .Flags = 0
            .Trustee = domain & "\" & user
        End With
        ' AddAce changes only the in-memory list. The list must be assigned back to the
        ' descriptor, put on the object and committed by SetInfo before the directory changes.
        dacl.AddAce(config)
        sd.DiscretionaryAcl = dacl
        adobj.Put("ntSecurityDescriptor", sd)
        adobj.SetInfo()

    End Sub

    ''' <summary>
    ''' Grants the service account access on every mailbox store and then every public store. A
    ''' single Try surrounds both loops, so the first failure skips all later stores. The error is
    ''' logged and not rethrown, so Install continues.
    ''' </summary>
    Private Sub SetAllSecurityPermissions()

        Dim guid
        Dim msg As String

        Try
            For Each guid In mailGuids
                SetSecurityPermissions(guid)
                msg = "Set permissions on Mailbox store: " & guid
                Log(msg)
            Next

            For Each guid In folderGuids
                SetSecurityPermissions(guid)
                msg = "Set permissions on Public store: " & guid
                Log(msg)
            Next

        Catch
            msg = "Error setting permissions : " & Err().Description & " " & Err().GetException.StackTrace
            Log(msg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the DNS name of the Active Directory domain the local computer belongs to. Each call
    ''' creates a new ADSystemInfo object.
    ''' </summary>
    Private Function DnsName() As String

        Dim adSysInfo As New ActiveDs.ADSystemInfo

        DnsName = adSysInfo.DomainDNSName

    End Function

    ''' <summary>
    ''' Creates two event registration items in the GlobalEvents folder of one mailbox store's
    ''' system mailbox, inside a single transaction. It returns False on any error, which lets
    ''' RegStoreEvent retry with another domain.
    ''' </summary>
    Private Function RegEvent(ByVal emaild As String, ByVal guid As String) As Boolean

        Dim msg As String
        Dim sURL
        Dim oConn As ADODB.Connection
        Dim oRec As ADODB.Record
        Dim oFields As ADODB.Fields

        Try

            sURL = "file://./backofficestorage/" & _
                    "ADMIN/" & emaild & "/MBX/SystemMailbox{" & guid & "}/StoreEvents/GlobalEvents"
            oConn = New ADODB.Connection
            oRec = New ADODB.Record

            oConn.Provider = "exoledb.datasource"
            oConn.Open(sURL)
            ' Both registrations take effect together at CommitTrans.
            oConn.BeginTrans()

            ' add mailstore events
            oRec.Open(sURL + "/" & "SpamKillerNewMailEvent", oConn, ADODB.ConnectModeEnum.adModeWrite, _
                ADODB.RecordCreateOptionsEnum.adCreateOverwrite)
            oFields = oRec.Fields
            ' Publish properties on the object.
            oFields("DAV:contentclass").Value = "urn:content-class:storeeventreg"
            oFields(PROP_EVENTMETHOD).Value = "onsyncsave"
            oFields(PROP_SINKCLASS).Value = "SpamAssassinEnterprise.NewMailSink"
            oFields(PROP_MATCHSCOPE).Value = "ANY"
            ' A message matches only if it is visible, of message content class, unread and
            ' smaller than 262144 bytes, and a MAPI string property equals 'SMTP'. The WHERE text
            ' is passed to the store as written.
            oFields(PROP_CRITERIA).Value = "WHERE ""DAV:ishidden"" = FALSE AND ""DAV:contentclass"" = 'urn:content-classes:message' AND ""urn:schemas:httpmail:read"" = FALSE AND ""DAV:getcontentlength"" < " & MAX_MSG_SIZE & " AND ""http://schemas.microsoft.com/mapi/proptag/x0c1e001e"" = 'SMTP'"
            oFields(PROP_ENABLED).Value = True
            oFields.Update()
            oFields = Nothing
            oRec.Close()

            ' add mailstore contact events
            oRec.Open(sURL + "/" & "SpamKillerNewContactEvent", oConn, ADODB.ConnectModeEnum.adModeWrite, _
                ADODB.RecordCreateOptionsEnum.adCreateOverwrite)
            oFields = oRec.Fields
            oFields("DAV:contentclass").Value = "urn:content-class:storeeventreg"
            oFields(PROP_EVENTMETHOD).Value = "onsyncsave"
            oFields(PROP_SINKCLASS).Value = "SpamAssassinEnterprise.NewMailSink"
            oFields(PROP_MATCHSCOPE).Value = "ANY"
            ' Contact items also fire the same sink on every synchronous save, with no other
            ' filter.
            oFields(PROP_CRITERIA).Value = "WHERE ""DAV:contentclass"" = 'urn:content-classes:person'"
            oFields(PROP_ENABLED).Value = True
            oFields.Update()
            oFields = Nothing
            oRec.Close()

            oConn.CommitTrans()
            oConn.Close()

            msg = "Store Events registered on: " & sURL
            Log(msg)
        Catch
            msg = "Error Registering Store Events: " & Err().Description
            Log(msg)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns the ID of the first binding whose display name matches. When none matches, the
    ''' function ends without Return and yields Nothing.
    ''' </summary>
    Function GetBindingId(ByRef Bindings As IEventBindings) As String

        Dim Binding As Object

        For Each Binding In Bindings
            If Binding.DisplayName = "SpamKillerSMTPEventSink" Then
                Return Binding.ID
            End If
        Next

    End Function

    ''' <summary>
    ''' Finds the on-arrival bindings of SMTP source instance 1 and deletes every binding with the
    ''' sink's display name. Each loop pass deletes one binding. Any error in the lookup is logged
    ''' and the method returns.
    ''' </summary>
    Private Sub UnRegSMTPEvent()
        Dim msg As String = "UnRegSMTPEvent"

        Log(msg)

        Try
            Dim eventManager As New CEventManager
            Dim eventUtil As New CEventUtil
            Dim sourceGUID As String
            Dim BindingManager As CEventBindingManager
            Dim Bindings As IEventBindings
            Dim Binding As Object

            sourceGUID = eventUtil.GetIndexedGUID(GUID_SmtpSource, 1)
            Dim eventSourceType As IEventSourceType = eventManager.SourceTypes.Item(1)
            Dim eventSource As IEventSource = eventSourceType.Sources.Item(sourceGUID)
            BindingManager = eventSource.GetBindingManager
            Bindings = BindingManager.Bindings(catidSmtpOnArrival)
            ' Each pass scans the collection again after the previous removal, so duplicate
            ' bindings with the same name are all removed.
            Do
                Try
                    Bindings.Remove(GetBindingId(Bindings))
                Catch
                    Exit Do  'Nothing found, an exception is thrown.
                End Try
            Loop

        Catch
            msg = "Error in UnregSMTPEvent: " & Err().GetException.Message
            Log(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Each store tries three domains in turn: the current emaild, the AD DNS name without its
    ''' first label, and finally a prompted value (a silent run tries emaild again). A domain that
    ''' works is kept for the following stores.
    ''' </summary>
    Private Sub RegStoreEvent()

        Dim msg As String = "RegStoreEvent"
        Dim guid
        Log(msg)

        ' Counts stores on which all three domain attempts failed.
        Dim fail = 0
        ' Without a domain from the command line, the first attempt uses the full AD DNS name.
        If emaild = Nothing Then
            emaild = DnsName()
        End If

        For Each guid In mailGuids
            If Not RegEvent(emaild, guid) Then
                ' The first label is dropped: for "ad.corp.local", IndexOf gives 2 and
                ' Substring(3) gives "corp.local". A name with no dot gives IndexOf -1, so
                ' Substring(0) returns the whole name.
                If RegEvent(DnsName.Substring(DnsName.IndexOf(".") + 1), guid) Then
                    emaild = DnsName.Substring(DnsName.IndexOf(".") + 1)
                Else
                    If Silent = False Then emaild = InputBox("We have tried installing SpamAssassin on " & DnsName() & ". This appears to be different from your email domain. Please enter your email domain below:")
                    If Not RegEvent(emaild, guid) Then
                        fail += 1
                        msg = "All domain combinations failed on: " & guid
                        Log(msg)
                    End If
                End If
            End If
        Next
        ' The check runs only after every store has been tried. The throw skips the EmailDomain
        ' save and the rest of Install.
        If fail > 0 Then
            msg = "Event regisitration failed on " & fail & " out of " & mailGuids.Count & " mail store(s). Please contact support"
            Log(msg)
            Throw New Exception("Failed to register Store Events")
        End If
        ' Saved so UnRegStoreEvent builds the same store URLs later.
        RegKey.SetValue("EmailDomain", emaild)

    End Sub

    ''' <summary>
    ''' Deletes both registration items from every mailbox store. It uses the EmailDomain registry
    ''' value, or DnsName when that value is absent. An exception here reaches Uninstall's Catch,
    ''' which then skips UnRegSMTPEvent.
    ''' </summary>
    Private Sub UnRegStoreEvent()
        ' The uninstall path does not run Install, so the store GUIDs are discovered here.
        InitGuids()
        Dim sURL
        Dim guid
        Dim oConn As ADODB.Connection
        Dim oRec As ADODB.Record
        Dim dsName = RegKey.GetValue("EmailDomain", DnsName())

        For Each guid In mailGuids
            sURL = "file://./backofficestorage/ADMIN/" & dsName & "/MBX/SystemMailbox{" & guid & "}/StoreEvents/GlobalEvents"
            oConn = New ADODB.Connection
            oConn.Provider = "exoledb.datasource"
            oConn.ConnectionString = sURL
            oConn.Open()

            oRec = New ADODB.Record
            oRec.Open(sURL + "/" & "SpamKillerNewMailEvent", oConn, ADODB.ConnectModeEnum.adModeWrite)
            oRec.DeleteRecord()
            oRec.Close()

            ' delete the registration item
            oRec.Open(sURL + "/" & "SpamKillerNewContactEvent", oConn, ADODB.ConnectModeEnum.adModeWrite)
            oRec.DeleteRecord()
            oRec.Close()
            oConn.Close()
        Next

    End Sub

    ''' <summary>
    ''' Recreates the performance counter category with five 32-bit item counters. Errors are
    ''' logged, not rethrown.
    ''' </summary>
    Private Sub InitPerfs()

        Dim dataList As System.Diagnostics.CounterCreationDataCollection
        Dim msg As String

        Try
            dataList = New System.Diagnostics.CounterCreationDataCollection

            'Prepare the counters not the host's responsibility
            Try
                ' Create throws if the category already exists, so the old one is deleted first.
                System.Diagnostics.PerformanceCounterCategory.Delete("SpamKiller ESB")
            Catch
                'category does not exist - nothing to delete
            End Try

            dataList.Add(New System.Diagnostics.CounterCreationData("Mails Processed", "This counter tracks the total number of mails processed by SpamAssassin Enterprise.", Diagnostics.PerformanceCounterType.NumberOfItems32))

            dataList.Add(New System.Diagnostics.CounterCreationData("Spam Found", "This counter tracks the total number of spam found by SpamAssassin Enterprise.", Diagnostics.PerformanceCounterType.NumberOfItems32))

            dataList.Add(New System.Diagnostics.CounterCreationData("Subjects Changed", "This counter tracks the total number of subjects changed by SpamAssassin Enterprise.", Diagnostics.PerformanceCounterType.NumberOfItems32))

            dataList.Add(New System.Diagnostics.CounterCreationData("Moved to System Junk Folder", "This counter tracks the total number of mails moved to the System Junk Folder", Diagnostics.PerformanceCounterType.NumberOfItems32))

            dataList.Add(New System.Diagnostics.CounterCreationData("Moved to User Junk Folder", "This counter tracks the total number of mails moved to users junk folders", Diagnostics.PerformanceCounterType.NumberOfItems32))


            System.Diagnostics.PerformanceCounterCategory.Create("SpamKiller ESB", "Statistics fro SpamAssassin Enterprise", dataList)
            msg = "Performance Counters Created"
            Log(msg)
        Catch
            msg = "Error creating performance counters. " & Err().GetException.Message
            Log(msg)
        End Try

    End Sub

    Private Sub CreateGroup()
        Dim msg As String
        Dim usersContainer As Object
        Dim group As Object
        ' RootDSE supplies the default naming context, so the group lives in the Users container
        ' of the current domain.
        Dim rootDSE As Object = GetObject("LDAP://RootDSE")

        usersContainer = GetObject("LDAP://CN=Users," & rootDSE.Get("defaultNamingContext"))
        ' On upgrade, the existing group object is renamed in two steps: first its sAMAccountName,
        ' then its RDN through MoveHere within the same container. Its members stay with the
        ' object.
        If (Upgrade) Then
            'Change name of group
            Try
                group = usersContainer.GetObject("group", "CN=SpamAssassin Users")
                With group
                    'changes name attribute
                    .SAMAccountName = "SpamKiller Users"
                    .SetInfo()
                    'changes object's RDN and DN
                    usersContainer.MoveHere(.ADsPath, "CN=SpamKiller Users")
                End With
                msg = "Old users migrated to new group"
                Log(msg)
            Catch
                msg = "Cannot upgrade group: " & Err().Description
                Log(msg)
            End Try
        Else
            Try
                group = usersContainer.Create("group", "CN=SpamKiller Users")
                With group
                    .sAMAccountName = "SpamKiller Users"
                    ' The type flags are ORed, making a domain-local security group.
                    .GroupType = ActiveDs.ADS_GROUP_TYPE_ENUM.ADS_GROUP_TYPE_DOMAIN_LOCAL_GROUP Or ActiveDs.ADS_GROUP_TYPE_ENUM.ADS_GROUP_TYPE_SECURITY_ENABLED
                    .SetInfo()
                End With
                msg = "SpamKiller Users group created"
                Log(msg)
            Catch
                ' A failure, such as a group that already exists, is logged only.
                msg = "Cannot create group: " & Err().Description
                Log(msg)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds a metabase entry for userprefs.asp under the web application of site 1. Anonymous and
    ''' basic authentication are off and NTLM is on, so that page alone requires integrated Windows
    ''' authentication.
    ''' </summary>
    Private Sub ModifyUserPrefVirtualDirectory()
        Dim page As Object
        Dim objVD As Object
        Dim msg As String

        Try
            page = GetObject("IIS://localhost/W3SVC/1/Root/spamkiller")
            objVD = page.Create("IIsWebFile", "userprefs.asp")
            With objVD
                .AuthAnonymous = False
                .AuthBasic = False
                .AuthNTLM = True
                .SetInfo()
            End With
            msg = "IIS page modified"
            Log(msg)
        Catch
            msg = "Cannot modify IIS page: " & Err().Description
            Log(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Counts mail-enabled user objects homed on this computer and throws when the count exceeds
    ''' MAX_USERS. The exception is not caught here, so Install stops before CreateApplication.
    ''' </summary>
    Sub CheckNumberOfUsers()

        Dim objConnection As New ADODB.Connection
        Dim objCommand As New ADODB.Command
        Dim objRecordSet As ADODB.Recordset
        Dim objRootDSE As ActiveDs.IADs = GetObject("LDAP://RootDSE")
        Dim msg As String

        objConnection.Provider = "ADsDSOObject"
        ' A client-side cursor makes RecordCount return the real row count rather than -1.
        objConnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        objConnection.Open("ADs Provider")
        objCommand.ActiveConnection = objConnection
        ' The ADSI query has four parts separated by semicolons: base, filter, attributes and
        ' scope. The leading * matches any msExchHomeServerName value that ends with this
        ' computer's name.
        objCommand.CommandText = "<LDAP://" & objRootDSE.Get("defaultNamingContext") & ">;(&(mailNickname=*)(&(objectCategory=person)(objectClass=user)(homeMDB=*)(msExchHomeServerName=*" & Environ("COMPUTERNAME") & ")));adspath,cn;subtree"
        objRecordSet = objCommand.Execute

        ' For example, 511 mailboxes throws, and exactly 510 passes.
        If objRecordSet.RecordCount > MAX_USERS Then
            If Silent = False Then
                MsgBox("SpamKiller ESB only installs in environments with less than " & MAX_USERS & " users.")
            End If
            Throw New Exception("Too many users")
        End If

        msg = "Found " & objRecordSet.RecordCount & " mailboxes on " & Environ("COMPUTERNAME")
        Log(msg)

    End Sub

    ''' <summary>
    ''' Detects the older release's registry key. It copies that key's values into RegKey and
    ''' deletes the old tree. It then moves the users preference folder to the new rules path and
    ''' restores a saved whitelist file.
    ''' </summary>
    Private Sub CheckUpgrade()

        Dim key As Microsoft.Win32.RegistryKey
        Dim msg As String

        Try
            ' A missing key throws inside the chain, or gives Nothing at its end; either is
            ' treated as "no older release".
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey _
                ("Software"). _
                OpenSubKey("Galvolix"). _
                OpenSubKey("SpamAssassin Enterprise", True)
        Catch
            Exit Sub
        End Try
        If key Is Nothing Then Exit Sub

        msg = "Upgrade detected"
        Log(msg)

        If Silent = False Then
            MsgBox("Upgrade detected. Old registry keys, groups, and user preferences will be upgraded.")
        End If
        Upgrade = True

        ' Both paths are read before the old values are copied below, so copied values cannot
        ' change them.
        Dim newPrefsDir As String = RegKey.GetValue("RulesPath")
        ' An OldRulesPath value already present is used as stored, without "\Rules" appended.
        Dim oldPrefsDir As String = RegKey.GetValue("OldRulesPath")
        If oldPrefsDir = Nothing Then
            ' The suffix is collapsed after joining, e.g. "…\Enterprise\" + "\Rules" gives
            ' "…\Enterprise\Rules".
            ' A silent run takes the default directory the prompt offers.
            oldPrefsDir = "C:\Program Files\Galvolix\SpamAssassin Enterprise\"
            If Silent = False Then oldPrefsDir = InputBox("Please enter directoy of previous installation", "Upgrade", oldPrefsDir)
            oldPrefsDir += "\Rules"
            oldPrefsDir = oldPrefsDir.Replace("\\", "\")
        End If

        Dim name
        ' Every value of the old key is copied. Values with the same name in RegKey are
        ' overwritten.
        For Each name In key.GetValueNames
            RegKey.SetValue(name, key.GetValue(name))
        Next

        msg = "Moving prefs from: " & oldPrefsDir & " to " & newPrefsDir
        Log(msg)
        key.Close()

        ' The old vendor tree is deleted only after its values are copied and its key is closed.
        Dim oldHklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software", True)
        oldHklm.DeleteSubKeyTree("Galvolix")

        Try
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(oldPrefsDir & "\users")
            ' MoveTo throws when the target folder already exists. That failure is logged and the
            ' upgrade continues.
            dirInfo.MoveTo(newPrefsDir & "\users")

        Catch
            msg = "User preference move failed: " & Err().Description
            Log(msg)
        End Try

        Try
            'Restore file that was saved during uninstall
            FileCopy("\SKEUpgrade.temp", newPrefsDir & "\whitelist.cf")
            Kill("\SKEUpgrade.temp")
        Catch
            msg = "whitelist.cf restore failed: " & Err().Description
            Log(msg)
        End Try


    End Sub

    Public Sub Install()
        Dim msg As String

        Try
            ' Runs first because it sets Upgrade for CreateGroup and copies older settings into
            ' RegKey before other steps read them.
            CheckUpgrade()
            CheckNumberOfUsers()
            CreateApplication()
            ' Must run before SetAllSecurityPermissions and RegStoreEvent, which read only the
            ' GUID lists it fills.
            InitGuids()
            SetAllSecurityPermissions()
            InitPerfs()
            CreateGroup()
            RegStoreEvent()
            ModifyUserPrefVirtualDirectory()

            msg = "Component installation finished"
            Log(msg)
        Catch
            If Silent = False Then
                MsgBox("There was an error installing Components")
            End If
            msg = "General Error: " & Err().Description
            Log(msg)
            msg = Err().GetException.StackTrace
            Log(msg)
        End Try

    End Sub

    Public Sub Uninstall()
        Try
            Dim catalog As New COMAdmin.COMAdminCatalog
            Dim applications As COMAdmin.COMAdminCatalogCollection = catalog.GetCollection("Applications")
            applications.Populate()
            RemoveApplication(catalog, applications)
            ' Commits the removals queued by RemoveApplication.
            applications.SaveChanges()
            UnRegStoreEvent()
            UnRegSMTPEvent()

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The first argument is either "/u" or a hex license string. When argument 2 is non-empty,
    ''' arguments 3 and 4 give the account and password, and an optional fifth argument gives the
    ''' email domain.
    ''' </summary>
    Public Sub Main()
        Dim args() As String

        ' The key must already exist: every later step reads or writes through RegKey.
        RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software"). _
                                        OpenSubKey("Network Associates"). _
                                        OpenSubKey("SpamKiller ESB", True)

        args = Environment.GetCommandLineArgs()

        ' The uninstall path opens no log file.
        If args.Length > 1 AndAlso Environment.GetCommandLineArgs(1) = "/u" Then
            Uninstall()
        Else
            LogOpen()
            ' Any first argument other than "/u" is decoded as a license, so it must be present
            ' before the credential arguments can be given.
            If args.Length > 1 Then
                WriteLicense(Environment.GetCommandLineArgs(1))
            End If

            ' A non-empty domain argument selects the silent path, which then reads arguments up
            ' to index 4.
            If Environment.GetCommandLineArgs().Length > 2 AndAlso Environment.GetCommandLineArgs(2).Equals("") = False Then
                Dim msg As String = "Arguments length: " & Environment.GetCommandLineArgs().Length
                Log(msg)

                domain = Environment.GetCommandLineArgs(2)
                msg = "Argument domain is '" & domain & "'"
                Log(msg)
                user = Environment.GetCommandLineArgs(3)
                msg = "Argument user is '" & user & "'"
                Log(msg)
                pass = Environment.GetCommandLineArgs(4)
                ' The email domain is read only when the argument count is exactly six, counting
                ' the program path.
                If Environment.GetCommandLineArgs().Length = 6 Then
                    emaild = Environment.GetCommandLineArgs(5)
                End If
            Else
                Silent = False
                Dim uInfo As New UserPasswordForm
                ' When GetUserInfo returns False, Main returns at once, before Install, LogClose
                ' and the final RegKey.Close.
                If uInfo.GetUserInfo(user, pass, domain) = False Then
                    Exit Sub
                End If
                MsgBox("If you change your password, you will also need to update the password stored on the COM+ Application", 0, "Warning")
            End If
            Install()
            LogClose()
        End If

        RegKey.Close()

    End Sub

    ''' <summary>
    ''' Maps one hex digit to its value, upper or lower case: '7' gives 7, and 'B' becomes 'b' and
    ''' gives 11. Input is not validated.
    ''' </summary>
    Function hextobin(ByVal c As Char) As Byte

        If (Char.IsDigit(c)) Then
            hextobin = Asc(c) - Asc("0")
        Else
            hextobin = Asc(Char.ToLower(c)) - Asc("a") + 10
        End If

    End Function

    ''' <summary>
    ''' Turns a hex string into bytes two characters at a time and stores them as a binary registry
    ''' value. For example, "1F" gives 1*16+15 = 31.
    ''' </summary>
    Sub WriteLicense(ByVal license As String)

        Dim myData() As Byte
        ' For an 8-character string the upper bound is 3, which gives 4 bytes.
        ReDim myData(license.Length / 2 - 1)

        For i As Integer = 0 To license.Length / 2 - 1
            myData(i) = hextobin(license.Chars(i * 2)) * 16 + hextobin(license.Chars(i * 2 + 1))
        Next

        RegKey.SetValue("LicenseInformation", myData)

    End Sub

    Sub LogOpen()

        Dim logPath As String

        ' InstallPath is joined to "Install.log" directly, so it must end with a separator;
        ' "C:\X\" gives "C:\X\Install.log".
        logPath = RegKey.GetValue("InstallPath", "") & "Install.log"
        LogHandle = FreeFile()
        ' Append mode keeps the logs of earlier runs.
        FileOpen(LogHandle, logPath, OpenMode.Append, OpenAccess.Write)
        Dim msg As String = "Logging Started"
        Log(msg)

    End Sub

    Sub Log(ByRef msg As String)

        Try
            ' Each line starts with the long time string and "::". Write errors are ignored so
            ' logging never interrupts an install step.
            PrintLine(LogHandle, System.DateTime.Now.ToLongTimeString & ":: " & msg)
        Catch
        End Try

    End Sub

    Sub LogClose()

        Dim msg As String = "Logging Ended"
        Log(msg)

        ' A blank line separates this run from the next one in the appended file.
        PrintLine(LogHandle, "")
        FileClose(LogHandle)

    End Sub

#Region "GUID Utils"
    ''' <summary>
    ''' Opens this server through CDOEXM and walks its storage groups and their mailbox and public
    ''' stores. For each store it binds the directory object at SourceURL and reads objectGUID. The
    ''' converted GUID goes to mailGuids or folderGuids.
    ''' </summary>
    Private Sub InitGuids()
        Dim oExchServer As ExchangeServer = New ExchangeServer
        Dim oSGroup As StorageGroup = New StorageGroup
        Dim oMailDB As MailboxStoreDB = New MailboxStoreDB
        Dim oPubDB As PublicStoreDB = New PublicStoreDB
        Dim oStorage As IDataSource2 = oExchServer
        Dim sgroup, mailDb, pubDB
        Dim msg As String

        Try
            ' If opening by computer name fails, an interactive run asks for the main node and
            ' saves it as ADServer. A silent run reads the node name from ADServer instead.
            oStorage.Open(Environ("COMPUTERNAME"))
        Catch
            If Silent = False Then
                Dim machine = InputBox("If you are running a cluster setup, please enter the machine name of the main node:", "Possible cluster setup detected")
                oStorage.Open(machine)
                RegKey.SetValue("ADServer", machine)
            Else
                oStorage.Open(CStr(RegKey.GetValue("ADServer")), Environ("COMPUTERNAME"))
            End If
        End Try

        For Each sgroup In oExchServer.StorageGroups
            ' The same helper objects are reopened for each item instead of being created per
            ' item.
            oSGroup.DataSource.Open(sgroup)
            For Each mailDb In oSGroup.MailboxStoreDBs
                oMailDB.DataSource.Open(mailDb)
                Dim objMailDb = GetObject(CType(oMailDB, MailboxStoreDBClass).SourceURL)
                ' GetInfo loads the object's properties before get reads objectGUID, which comes
                ' as a 16-byte array.
                objMailDb.Getinfo
                mailGuids.Add(TranslateGuid(objMailDb.get("objectGUID")))
            Next

            For Each pubDB In oSGroup.PublicStoreDBs
                oPubDB.DataSource.Open(pubDB)
                Dim objPubDb = GetObject(CType(oPubDB, PublicStoreDBClass).SourceURL)
                objPubDb.Getinfo
                folderGuids.Add(TranslateGuid(objPubDb.get("objectGUID")))
            Next

        Next

        msg = "Found " & mailGuids.Count & " mail store(s) & " & folderGuids.Count & " public store(s)"
        Log(msg)

        oExchServer = Nothing
        oSGroup = Nothing
        oMailDB = Nothing

    End Sub

    Private Function ByteToHex(ByVal b As Byte) As String
        Dim tmp As String

        ' Hex gives uppercase digits without a leading zero, so 10 becomes "A" and is padded to
        ' "0A".
        tmp = Hex(b)
        If tmp.Length = 1 Then
            tmp = "0" & tmp
        End If
        Return tmp
    End Function

    ''' <summary>
    ''' Formats a 16-byte objectGUID as hyphenated text without braces. The first three groups have
    ''' their bytes reversed, and the last two keep byte order: bytes 00..0F give
    ''' "03020100-0504-0706-0809-0A0B0C0D0E0F". SetSecurityPermissions uses the result in
    ''' "&lt;GUID=...&gt;", and RegEvent wraps it in braces.
    ''' </summary>
    Private Function TranslateGuid(ByVal guid() As Byte) As String
        Dim formatted As String
        Dim i As Integer

        For i = 3 To 0 Step -1
            formatted = formatted & ByteToHex(guid(i))
        Next
        formatted = formatted & "-"
        For i = 5 To 4 Step -1
            formatted = formatted & ByteToHex(guid(i))
        Next
        formatted = formatted & "-"
        For i = 7 To 6 Step -1
            formatted = formatted & ByteToHex(guid(i))
        Next
        formatted = formatted & "-"
        For i = 8 To 9 Step 1
            formatted = formatted & ByteToHex(guid(i))
        Next
        formatted = formatted & "-"
        For i = 10 To 15 Step 1
            formatted = formatted & ByteToHex(guid(i))
        Next
        TranslateGuid = formatted

    End Function

#End Region

End Module
