Option Explicit On

Imports Microsoft.Win32
Imports System.Threading
Imports System.Runtime.InteropServices.Marshal

Friend Module EventHandlerModule

    ' Logging levels
    Public Const INFO_LEVEL As Integer = 5
    Public Const DEBUG_LEVEL As Integer = 10
    Public Const ERROR_LEVEL As Integer = 1

    ' Settings for reading AD to find actual location of junk folder
    '================================================================
    Private Const ADS_SID_SAM As Integer = 2
    Private Const ADS_SID_ACTIVE_DIRECTORY_PATH As Integer = 6

    ' Registry Keys
    '================================================================
    Private Const SPAMD_POOL_KEY As String = "spamd_pool_size" 'Used by SNMP
    ''' <summary>
    ''' Default score at which subjects are tagged and reports attached.
    ''' </summary>
    Private Const DEFAULT_THRESHOLD As Integer = 5 'what level of spaminess deserves treatment
    Public DEFAULT_INSTALL_PATH As String = System.Environment.SystemDirectory

    'Tweak the properties listed in this set of variables to set all functional preferences.
    'These preferences come from Registry.
    '===================================================================================
    Public regMoveToUser As Integer
    Public regMoveToSystem As Integer
    Public regAttachReport As Integer
    Public regSpamLevelStars As Integer
    Public regRewriteSubject As Integer
    Public regProtectAll As Integer
    Private regSpamLevelChar As String
    Private regSubjectTag As String
    Private regSysFolder As String
    Private regCacheTimeout As Integer
    Private regEnableADCache As Integer

    'Specifies the max number of msgs this service processes before refreshing trial and thowing away the spamclients
    'This prevents [c++] spamc from leaking too much memory.
    Public Const DEFAULT_MSG_RESTART As Integer = 1000
    Public MSG_RESTART_LIMIT As Integer
    Public RestartMailsProcessed As Integer
    Public Const MSG_RESTART_KEY_NAME As String = "msg_restart_size"

    'Specifies the timeout for the socket used to send commands to spamd
    Public Const SPAM_CLIENT_TIMEOUT_DEFAULT = 30000
    ''' <summary>
    ''' The timeout and throttle values are milliseconds: 30000 is 30 seconds and 15000 is 15
    ''' seconds.
    ''' </summary>
    Public SPAM_CLIENT_TIMEOUT As Integer
    Public Const SPAM_CLIENT_TIMEOUT_KEY_NAME = "spamc_timeout"

    'Specifies the timeout for the socket used to send commands to spamd
    Public Const SPAM_CLIENT_THROTTLE_DEFAULT = 15000
    Public SPAM_CLIENT_THROTTLE As Integer
    Public Const SPAM_CLIENT_THROTTLE_KEY_NAME = "spamc_throttle"

    'location of the log file
    Private Const LogFile As String = "StoreSink.log"
    Private Const INSTALL_PATH_KEY As String = "InstallPath"


    Private LogLevel As Integer 'Only log if <= this value.
    Private Const LOG_KEY As String = "log_level"
    Public RegKey As Microsoft.Win32.RegistryKey
    Private myLogLockoutMutex As System.Threading.Mutex
    Private myMinute As System.TimeSpan

    ' Active directory search stuff for IsMember()
    Private varDomainNC As String
    Private SAUserGroup As interop.activeds.IADsGroup
    Private SAUserGroupConnection As ADODB.Connection
    Private LogHandle As Integer
    Private RegistrationValid As Boolean

    Private Enabled As Boolean 'Is this part of the domain?
    Private spamdPoolSize As Integer 'How many spamd is in our pool

    Private sinkEventLog As New Diagnostics.EventLog
    Private rulesLocation As String
    Private debugLocation As String 'Client side debug location. 

    ' keep performance monitors in a shared module
    Private perfMon As PerfMonitor

    Public ContactsImportedUsers As New Hashtable
    Public EnabledUsers As New Hashtable

    ' Pool of spam clients
    Private spamClientList() As interop.spamc.ISpamClient
    ''' <summary>
    ''' These three arrays are parallel: one entry per pooled client, at the same index.
    ''' </summary>
    Private spamClientInUseList() As Boolean
    Private spamClientResetList() As Boolean
    Private spamClientSemaphore As Semaphore

    ' Set this variable to get more detailed per-function timings
    Public timer As New PerformanceTimer

    ''' <summary>
    ''' Inbox folder name, shared across all mailboxes once set.
    ''' </summary>
    Public InboxString As String = ""

    Private LogInited As Boolean = False
    Private EventLogInited As Boolean = False

    Private IsRegistered As Boolean = True
    Private IsTrial As Boolean = True

    Private nailite As interop.nailitewrapper.INAILiteWrapper = New interop.nailitewrapper.CNAILiteWrapperClass()

    ''' <summary>
    ''' Order matters. The event log comes first so early failures can be reported, the registry
    ''' before the file log because the log reads log_level and InstallPath, and the log before the
    ''' spam clients because they log.
    ''' </summary>
    Sub New()
        Try
            InitEventLog()
            InitRegistry()
            InitLog()
            InitSpamClient()

            InitSAUserGroup()

            InitADCache()

            perfMon = New PerfMonitor()

            myMinute = New System.TimeSpan(0, 1, 0)

            'check license
            CheckLicensing()

            Dim clearADCacheThread As New System.Threading.Thread(AddressOf ClearADCache)
            clearADCacheThread.Start()

            Dim msg As String = "SpamAssassainEnterprise.NewMailSink creation succeeded."
            LogMessage(msg, DEBUG_LEVEL)
        Catch
            Dim msg As String = "Error in in sync creation: " + Err.Description + ":" _
              + Err.GetException.StackTrace
            ' Before the file log exists, errors go to the event log.
            If (Not LogInited And EventLogInited) Then
                EventLog.WriteEntry("SpamKiller ESB", msg, EventLogEntryType.Error)
            Else
                LogMessage(msg, ERROR_LEVEL)
            End If
        End Try
    End Sub

    Sub finalize()
        CloseSAUserGroup()
        CloseLog()
        CloseRegistry()
    End Sub

    'Attempts to query purchased products against the reg key
    'if the license is bogus, we receive false. We need to exit.
    'Value: product_list
    Private Function CheckRegistrationKey() As Boolean
        Dim registration As Object
        Dim productList As String
        Dim isValid As Boolean
        Dim isExpired As Boolean
        Dim licenseKey As String
        Dim daysLeft As Integer
        Dim expireDate As Date
        registration.GetRegistrationSettings(RegKey, productList, isValid, isExpired, licenseKey, daysLeft, expireDate)
        CheckRegistrationKey = isValid
        RegistrationValid = isValid And Not isExpired
    End Function

    Private Sub CloseSAUserGroup()
        SAUserGroup = Nothing
        SAUserGroupConnection.Close()
        SAUserGroupConnection = Nothing
    End Sub

    Private Sub CloseLog()
        FileClose(LogHandle)
        myLogLockoutMutex.Close()
    End Sub

    Private Sub CloseRegistry()
        RegKey.Close()
    End Sub

    Function GetMailboxString(ByVal url As String) As String
        Dim totalstring As String
        totalstring = Nothing
        '_MBX_'
        Dim idx As Integer = url.IndexOf("MBX")
        ' The url must contain MBX, or IndexOf gets -1 as its start and throws. Example:
        ' ".../MBX/user/Inbox/a.EML" gives ".../MBX/user".
        idx = url.IndexOf("/", idx)
        If (idx >= 0) Then
            'Get the second / so we have domain/MBX/Person
            idx = url.IndexOf("/", idx + 1)
            If idx >= 0 Then
                totalstring = url.Substring(0, idx)
            End If
        End If
        Return totalstring
    End Function

    Function GetMailboxFolder(ByVal url As String) As CDO.Folder
        Dim fMB As CDO.Folder = New CDO.Folder
        fMB.DataSource.Open(GetMailboxString(url))
        Return fMB
    End Function

    Private Function GetInboxName(ByVal url As String) As String
        Dim inboxpath As String = ""
        Dim fMB As CDO.Folder
        fMB = GetMailboxFolder(url)
        If fMB Is Nothing = False Then
            inboxpath = CType(fMB.Fields("urn:schemas:httpmail:inbox").Value, String)
            ' The store gives the inbox as a full url, and only its last segment is kept.
            Dim idx As Integer = inboxpath.LastIndexOf("/")
            inboxpath = inboxpath.Substring(idx + 1, inboxpath.Length - (idx + 1))
        End If
        Return inboxpath
    End Function

    ''' <summary>
    ''' OpenSubKey returns Nothing for a missing key, so the reads below throw and Sub New's Catch
    ''' reports it. The last key is opened writable.
    ''' </summary>
    Private Sub InitRegistry()
        'open, destroy registry stuff

        RegKey = _
          Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Network Associates").OpenSubKey("SpamKiller ESB", True)

        'open keys for preferences
        regMoveToUser = CType(RegKey.GetValue("move_to_user", 5), Integer)
        regMoveToSystem = CType(RegKey.GetValue("move_to_system", 0), Integer)
        regAttachReport = CType(RegKey.GetValue("attach_report", 2), Integer)
        regSpamLevelStars = CType(RegKey.GetValue("spam_level_stars", 1), Integer)
        regRewriteSubject = CType(RegKey.GetValue("rewrite_subject", 0), Integer)
        regProtectAll = CType(RegKey.GetValue("allusers_protection", 0), Integer)
        regSpamLevelChar = CType(RegKey.GetValue("spam_level_char", "*"), String)
        regSubjectTag = CType(RegKey.GetValue("subject_tag", "***SPAM***"), String)
        regSysFolder = CType(RegKey.GetValue("system_junk_folder", "Junk Mail"), String)
        regCacheTimeout = CType(RegKey.GetValue("cache_timeout", 1440), Integer)
        regEnableADCache = CType(RegKey.GetValue("enable_ad_cache", 0), Integer)

        ' An empty system_junk_folder falls back to "Junk Mail".
        If regSysFolder.Length = 0 Then
            regSysFolder = "Junk Mail"
        End If
    End Sub


    Function GetSpamClient(ByVal username As String) As interop.spamc.ISpamClient
        Dim funcTimer As PTimer = timer.StartTimer("GetSpamClient")
        Try
            ' One permit per pooled client. If P throws, the whole COM+ application is shut down
            ' instead of handing out a shared client.
            spamClientSemaphore.P()
        Catch
            Dim msg As String = "GetSpamClient failed due to timeout, restarting application.: " + username
            LogMessage(msg, ERROR_LEVEL)
            RestartServer()
        End Try
        System.Threading.Monitor.Enter(spamClientList)
        Dim idx As Integer = 0
        If username <> "" Then
            ' Picks a start slot from the first character so one user tends to reuse one client.
            ' Example: "alice" with a pool of 4 gives 97 Mod 26 = 19, 19 * 4 = 76, 76 \ 26 = 2.
            ' The result always falls between 0 and spamdPoolSize - 1.
            Dim nameIdx As Integer = Asc(username.Chars(0)) Mod 26
            idx = nameIdx * spamdPoolSize
            idx = idx \ 26
            ' Probes forward to the next free slot. The semaphore admits at most spamdPoolSize
            ' holders, so a free marked slot exists and the loop ends.
            While (spamClientInUseList(idx) = True)
                idx = (idx + 1) Mod spamdPoolSize
            End While
            spamClientInUseList(idx) = True
        End If
        System.Threading.Monitor.Exit(spamClientList)
        ' A slot flagged by ResetSpamcList is rebuilt here on its next checkout. This runs outside
        ' the monitor, which is allowed because the slot is already marked in use by this caller.
        If (spamClientResetList(idx) = True) Then
            spamClientList(idx) = Nothing
            ' Collect after dropping the old client so its COM object is released before the new
            ' one starts.
            System.GC.Collect()
            Dim sClient As Object
            sClient = New interop.spamc.SpamClientClass
            sClient.Init(rulesLocation, debugLocation)
            spamClientList(idx) = CType(sClient, interop.spamc.ISpamClient)
            spamClientResetList(idx) = False
        End If
        GetSpamClient = spamClientList(idx)
        funcTimer.StopTimer()
    End Function

    Private Sub ResetSpamcList()
        Dim idx As Integer
        For idx = 0 To spamdPoolSize - 1
            spamClientResetList(idx) = True
        Next
    End Sub

    'If there is still a client, and it belongs to us release it.  
    'If the client is nothing, then we already freed it, or an exception
    'occurred before the client was recovered.
    Public Sub PutSpamClient(ByRef spamc As interop.spamc.ISpamClient)
        Dim idx As Integer
        For idx = 0 To spamdPoolSize - 1
            If (spamClientList(idx) Is spamc) Then
                spamClientInUseList(idx) = False
                ' Clearing the caller's reference is what stops a second call from releasing the
                ' semaphore twice. The Catch in ProcessMailDelivery relies on this.
                spamc = Nothing
                spamClientSemaphore.v()
                Exit For
            End If
        Next

    End Sub

    ' Create the spam clients.  spamd can handle upto 
    ' ! The server must be licensed for at least 'spamd_pool_size' spamclients
    ' - the number of value in the registry.
    ' - if 'spamd_pool_size' is zero or dont exist in the registry, we create one.
    Private Sub InitSpamClient()
        Dim initMsg As String = "InitSpamClient"
        LogMessage(initMsg, DEBUG_LEVEL)

        ' Pool size defaults to 1, zero counts as 1, and the semaphore gets that many permits.
        spamdPoolSize = CType(RegKey.GetValue(SPAMD_POOL_KEY, 1), Integer)
        If spamdPoolSize = 0 Then spamdPoolSize = 1

        SPAM_CLIENT_THROTTLE = CType(RegKey.GetValue(SPAM_CLIENT_THROTTLE_KEY_NAME, SPAM_CLIENT_THROTTLE_DEFAULT), Integer)

        SPAM_CLIENT_TIMEOUT = CType(RegKey.GetValue(SPAM_CLIENT_TIMEOUT_KEY_NAME, SPAM_CLIENT_TIMEOUT_DEFAULT), Integer)

        spamClientSemaphore = New Semaphore(spamdPoolSize)

        ' ReDim takes an upper bound, so each array holds spamdPoolSize + 1 entries. Only 0 to
        ' spamdPoolSize - 1 are ever used.
        ReDim spamClientList(spamdPoolSize)

        ReDim spamClientInUseList(spamdPoolSize)

        ReDim spamClientResetList(spamdPoolSize)

        rulesLocation = CType(RegKey.GetValue("RulesPath", "C:\program files\Network Associates\SpamKiller ESB\rules"), String)
        debugLocation = ""
        ' An engine log path is passed only when log_level is not 1.
        If RegKey.GetValue(LOG_KEY, ERROR_LEVEL) <> ERROR_LEVEL Then
            Dim installLocation As String = CType(RegKey.GetValue(INSTALL_PATH_KEY, DEFAULT_INSTALL_PATH), String)
            debugLocation = installLocation + "\EngineLog.log"
        End If

        Dim idx As Integer
        For idx = 0 To spamdPoolSize - 1
            Dim sClient As Object
            sClient = New interop.spamc.SpamClientClass
            sClient.Init(rulesLocation, debugLocation)
            spamClientList(idx) = CType(sClient, interop.spamc.ISpamClient)
            spamClientInUseList(idx) = False
            spamClientResetList(idx) = False
        Next
    End Sub

    Private Sub InitEventLog()
        Try
            ' This throws when the source already exists. Ignoring that lets later starts go on.
            Diagnostics.EventLog.CreateEventSource("SpamKiller ESB", "Application")
        Catch
        End Try

        sinkEventLog.Source = "SpamKiller ESB"
        EventLogInited = True
        Diagnostics.EventLog.WriteEntry("SpamKiller ESB", "SpamKiller ESB started.", EventLogEntryType.Information)
    End Sub


    Private Sub InitLog()
        LogLevel = CType(RegKey.GetValue(LOG_KEY, ERROR_LEVEL), Integer)
        ' The name "LogControlMutex" makes this mutex machine-wide and not just per instance.
        myLogLockoutMutex = New System.Threading.Mutex(False, "LogControlMutex")
        LogHandle = FreeFile()
        LogInited = True

        Dim msg As String = "Log Started"
        LogMessage(msg, DEBUG_LEVEL)
    End Sub

    Private Sub InitSAUserGroup()
        Dim groupname As String = CType(RegKey.GetValue("GroupName", "SpamKiller Users"), String)

        'Populate Var.. variable by looking at root Of This DSA
        Dim rootDSE As interop.activeds.IADs = GetObject("LDAP://RootDSE")
        varDomainNC = CType(rootDSE.Get("defaultNamingContext"), String)

        'prepare connection using adodb
        SAUserGroupConnection = New ADODB.Connection
        Dim goCommand As New ADODB.Command
        SAUserGroupConnection.Provider = "ADsDSOObject"
        SAUserGroupConnection.Open("ADs Provider")

        'create selection statement for this user, and store domain specific settings into ArrayList
        Dim groupSelectionStatement As String = "<GC://" & varDomainNC & _
           ">;(&(objectClass=group)(samAccountName=" & EscapeLdapFilterValue(groupname) & "));adspath,cn;subtree"
        goCommand.ActiveConnection = SAUserGroupConnection
        goCommand.CommandText = groupSelectionStatement
        Dim rs As ADODB.Recordset = goCommand.Execute
        ' Exactly one match is required. Throwing here stops the rest of Sub New.
        If Not rs.RecordCount = 1 Then
            Throw New Exception("Group " & groupname & " was not found in Active Directory, or was not unique")
        Else
            SAUserGroup = CType(GetObject(CType(rs.Fields("adspath").Value, String)), interop.activeds.IADsGroup)
        End If
        rs.Close()
        rs = Nothing
        goCommand = Nothing
        rootDSE = Nothing
    End Sub

    ' Escapes the characters that have a meaning inside an LDAP search filter.
    Private Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return value
        ' Backslash must be escaped first. Otherwise the backslashes added by the later
        ' replacements would be escaped again. Example: "a*b" becomes "a\2ab".
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
    End Function

    Private Function IsMember(ByRef user As interop.activeds.IADsUser, ByRef group As interop.activeds.IADsGroup) As Boolean
        Try
            IsMember = False
            ' The direct check runs first. Only if it fails are member groups searched,
            ' recursively.
            If group.IsMember(user.ADsPath) Then
                IsMember = True
            Else
                'If not found peform a recursive check
                Dim mygroup As interop.activeds.IADsGroup
                Dim members As interop.activeds.IADsMembers = group.Members
                Dim filter(0) As Object
                filter(0) = "group"
                ' The filter restricts enumeration to group objects, so only subgroups are
                ' recursed into.
                members.Filter = filter '' Limits enumeration to only groups
                Dim obj As Object
                For Each obj In members 'Should only return groups
                    Try
                        mygroup = CType(obj, interop.activeds.IADsGroup)
                        If IsMember(user, mygroup) Then
                            IsMember = True
                            Exit For
                        End If
                    Catch
                        ' A subgroup that cannot be read is logged and skipped, and the search
                        ' goes on with the next one.
                        Dim msg As String = "Exception casting subgroup: " & Err.Description & " " _
                            & Err.GetException.StackTrace
                        LogMessage(msg, DEBUG_LEVEL)
                    End Try
                Next obj
            End If
        Catch
            Dim msg As String = "Error in IsMember: " + Err.Description + ":" _
              + Err.GetException.StackTrace
            LogMessage(msg, ERROR_LEVEL)
        End Try
        Return IsMember
    End Function

    Private Function Registered() As Boolean
        Dim funcTimer As PTimer = timer.StartTimer("Registered")
        Registered = RegistrationValid Or CheckRegistrationKey()
        funcTimer.StopTimer()
        Return Registered
    End Function

    Private Function IsEnabled(ByRef user As interop.activeds.IADsUser, ByRef username As String) As Boolean
        Dim funcTimer As PTimer = timer.StartTimer("IsEnabled")
        IsEnabled = False

        Dim msg As String
        If regProtectAll = 1 Then
            IsEnabled = True
        ElseIf Not user Is Nothing Then
            If regEnableADCache = 0 Then
                IsEnabled = IsMember(user, SAUserGroup)
            Else
                ' A missing key reads as Nothing, which separates "not yet checked" from a cached
                ' False.
                If EnabledUsers(username) Is Nothing Then
                    IsEnabled = IsMember(user, SAUserGroup)
                    ' Written under the lock the clearing thread holds, as other events write too.
                    SyncLock EnabledUsers
                        EnabledUsers(username) = IsEnabled
                    End SyncLock
                    msg = "User " + username + " is now cached"
                    LogMessage(msg, DEBUG_LEVEL)
                Else
                    IsEnabled = CType(EnabledUsers(username), Boolean)
                    msg = "User " + username + " was cached"
                    LogMessage(msg, DEBUG_LEVEL)
                End If
            End If
        End If
        msg = "IsEnabled " + CStr(IsEnabled)
        LogMessage(msg, DEBUG_LEVEL)

        funcTimer.StopTimer()
    End Function

    Function InFolder(ByVal url As String, ByVal foldername As String) As Boolean
        ' The url must contain MBX and name an item inside a folder. Otherwise an index of -1
        ' reaches IndexOf or Substring and they throw.
        Dim idx As Integer = url.IndexOf("MBX")
        idx = url.IndexOf("/", idx)
        If (idx >= 0) Then
            'Get the second / so we have domain/MBX/Person
            idx = url.IndexOf("/", idx + 1)
            If idx >= 0 Then
                'Get the next / which will be the folder
                Dim idx2 As Integer = url.IndexOf("/", idx + 1)

                Dim folder As String = url.Substring(idx + 1, idx2 - (idx + 1))
                ' Example: ".../MBX/user/Inbox/a.EML" is in "Inbox", but
                ' ".../MBX/user/Inbox/Sub/a.EML" is not.
                If foldername = folder Then
                    ' If there are no further / , we are in the foldername, not subfolder of.
                    If url.IndexOf("/", idx2 + 1) = -1 Then
                        ' we are in the inbox, not a subbox
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Private Function IsInbox(ByVal url As String) As Boolean
        Dim result As Boolean = False
        Dim msg As String = ""
        ' The inbox name is read once, from the first url seen, and then reused for every mailbox.
        If InboxString = "" Then
            InboxString = GetInboxName(url)
        End If

        If (InboxString <> "") Then
            If InFolder(url, InboxString) Then result = True
        End If
        msg = "IsInbox : " + CStr(result) + " : " + url
        LogMessage(msg, DEBUG_LEVEL)
        Return result
    End Function

    Private Function GetMessage(ByRef recItem As ADODB.Record) As String
        Dim funcTimer As PTimer = timer.StartTimer("GetMessage")
        Dim CDOMsg As New CDO.Message
        If CDOMsg Is Nothing Then Throw New Exception("CDO.Message creation failed")
        CDOMsg.DataSource.OpenObject(recItem, "_Record")

        ' The raw text starts with two extra lines. The Remove below cuts through the second CRLF,
        ' so "A\r\nB\r\nC" becomes "C".
        GetMessage = CDOMsg.BodyPart.GetStream.ReadText
        CDOMsg.BodyPart.GetStream.Close()

        'Remove the extra \r\n added when pulling the stream from the item.
        GetMessage = GetMessage.Remove(0, (GetMessage.IndexOf(ControlChars.Cr, GetMessage.IndexOf(ControlChars.Cr) + 1) + 2))
        CDOMsg = Nothing
        funcTimer.StopTimer()
    End Function

    Private Sub CreateMailFolder(ByRef folderURL As String)
        Dim cRecord As New ADODB.Record
        With cRecord
            ' adCreateCollection makes a folder, and the content class below makes it show as a
            ' mail folder.
            .Open(folderURL, , ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adCreateCollection)
            .Fields("DAV:contentclass").Value = "urn:content-classes:mailfolder"
            .Fields.Update()
            .Close()
        End With
    End Sub

    'Just move it to the junkmail folder.
    Private Sub MoveToUserJunk(ByRef msginfo As MessageInfo)
        Dim msg As String = "MoveToUserJunk  " + msginfo.bstrUrl
        LogMessage(msg, DEBUG_LEVEL)

        ' The junk folder is the parent folder with the inbox name swapped for "Junk Mail".
        Dim junkFolder As String = msginfo.bstrUrl.Substring(0, msginfo.bstrUrl.LastIndexOf("/"))
        junkFolder = junkFolder.Replace(InboxString, "Junk Mail")
        Dim dest As String = junkFolder
        ' A fresh GUID as the item name keeps the move from colliding with an existing item.
        dest = dest + "/" + System.Guid.NewGuid.ToString

        Try
            ' Any failure is treated as a missing folder: the folder is created and the move
            ' retried once. A second failure propagates.
            msginfo.recItem.MoveRecord(, dest)
            msg = "Got past MoveRecord"
            LogMessage(msg, DEBUG_LEVEL)
        Catch
            'Check if the error is the junkfolder doesn't exist.
            'Create the folder if it doesn't exist.
            'Otherwise bail.
            msg = "Trying to create Junk folder.."
            LogMessage(msg, DEBUG_LEVEL)
            CreateMailFolder(junkFolder)
            msg = "Junk folder created"
            LogMessage(msg, DEBUG_LEVEL)
            msginfo.recItem.MoveRecord(, dest)
            msg = "Got past MoveRecord"
            LogMessage(msg, DEBUG_LEVEL)
        End Try
        perfMon.IncPerf(InstantPerf.MailMovedToUser)
    End Sub

    'MoveMessage performs a CopyTo ... SaveTo, Optionally rewrites the
    'body of the copy, and prepares to save it to the new container.
    'Then DeletesRecord instead of moving because you -can't- move items between namespaces.
    '     bags of magic.. please kill me!
    Private Function MoveMessage(ByRef dest As String, ByVal report As interop.spamc.ISpamReport, ByRef msginfo As MessageInfo) As CDO.Message
        Dim msg As String = "MoveMessage"
        LogMessage(msg, DEBUG_LEVEL)

        'Use MS here because it reads the debug headers
        'when DP1 copies the msg, data is lost.
        Dim originalMsg As New CDO.Message
        Dim copyMsg As New CDO.Message

        originalMsg.DataSource.OpenObject(msginfo.recItem, "_Record")
        ' Changes are made on a second message opened over the first, and only that copy is saved
        ' to the new container.
        copyMsg.DataSource.OpenObject(originalMsg, "IMessage")

        'set some fields. If these fields aren't set, backstore stops.
        copyMsg.Fields.Item("http://schemas.microsoft.com/exchange/outlookmessageclass").Value = "IPM.Note"
        copyMsg.Fields.Item("urn:schemas:httpmail:read").Value = 0

        ' A threshold of 0 tags every moved message whose score is not negative, when subject
        ' rewriting is on.
        RewriteSubject(copyMsg, regSubjectTag, report, 0)

        ' This adds the X-spam-checker header and also updates
        ' the version if required.
        AddSpamCheckerHeader(copyMsg, True)
        AttachReport(copyMsg, report, 0)
        AddSpamLevelHeader(copyMsg, report)

        'Mark message as read.
        copyMsg.Fields("http://schemas.microsoft.com/mapi/proptag/x0e070003").Value = 0
        copyMsg.Fields.Update()

        Dim ds As CDO.IDataSource = CType(copyMsg, CDO.IDataSource)
        ds.SaveToContainer(dest)
        MoveMessage = copyMsg
    End Function


    Private Sub MoveToSystemJunk(ByRef msginfo As MessageInfo, ByVal report As interop.spamc.ISpamReport)
        'Put the message in the sys Junk folder
        'Rewrite subject line
        'Delete the record that is being pulled from the store
        Dim msg As String = "MoveToSystemJunk " + msginfo.bstrUrl
        LogMessage(msg, DEBUG_LEVEL)
        perfMon.IncPerf(InstantPerf.MailMovedToSys)

        'manipulate msg URI to point to system junk
        Dim junkString As String = msginfo.recItem.ParentURL
        ' The shared folder lives beside MBX. Example: ".../dom/MBX/user/Inbox" becomes
        ' ".../dom/Public Folders/Junk Mail".
        junkString = junkString.Substring(0, junkString.IndexOf("/MBX/")) _
          + "/Public Folders/" + regSysFolder

        Try
            MoveMessage(junkString, report, msginfo)
        Catch
            'Check if the error is the junkfolder doesn't exist.
            'Create the folder if it doesn't exist.
            'Otherwise bail.
            msg = "Trying to create Junk folder.."
            LogMessage(msg, DEBUG_LEVEL)
            CreateMailFolder(junkString)
            msg = "Junk folder created"
            LogMessage(msg, DEBUG_LEVEL)
            MoveMessage(junkString, report, msginfo)
        End Try
        ' The original is deleted only after a copy was saved. If both saves throw, this line is
        ' never reached and the item stays.
        msginfo.recItem.DeleteRecord()
    End Sub


    Private Sub AddSMTPHeader(ByVal header As String, ByVal val As String, ByVal recitem As Object)
        Dim oldmsg As String
        Dim newstring As String
        Dim idx As Integer
        oldmsg = CStr(recitem.Fields.Item("http://schemas.microsoft.com/mapi/proptag/x007d001E").Value)
        ' The new header goes just before the last blank line, so it ends up as the final header
        ' line. The transport headers must contain a CRLF CRLF; without one, idx is -1 and Insert
        ' throws.
        idx = oldmsg.ToLower.LastIndexOf(vbCrLf & vbCrLf)
        newstring = oldmsg.Insert(idx, vbCrLf & header & ": " & val)
        recitem.Fields.Item("http://schemas.microsoft.com/mapi/proptag/x007d001E").Value = newstring
    End Sub


    Private Sub AttachReport(ByRef recitem As Object, ByRef report As interop.spamc.SpamReport, Optional ByVal threshold As Decimal = DEFAULT_THRESHOLD, Optional ByVal usecdo As Boolean = True)
        ' attach_report 2 always attaches, 1 attaches only at or above the threshold, any other
        ' value never does.
        If ((2 = regAttachReport) Or _
          (regAttachReport = 1 And CDec(report.score) >= threshold)) Then
            Dim tmpreport As String
            Dim msg As String = "AttachReport"
            LogMessage(msg, DEBUG_LEVEL)

            'Multi-line report messes up formatting of headers
            tmpreport = report.report.Replace(vbCrLf, vbCrLf & Chr(9))
            ' Continuation lines start with a tab so each report line stays part of one folded
            ' header.
            If usecdo Then
                recitem.Fields.Item("urn:schemas:mailheader:X-SpamReport").Value = tmpreport
            Else
                AddSMTPHeader("X-SpamReport", tmpreport, recitem)
            End If
        End If
    End Sub

    Private Sub RewriteSubject(ByRef recItem As Object, ByVal subjectTag As String, ByRef report As interop.spamc.SpamReport, Optional ByVal threshold As Decimal = DEFAULT_THRESHOLD)
        ' The default threshold is 5. rewrite_subject 0 turns this off.
        If CDec(report.score) >= threshold And Not regRewriteSubject = 0 Then
            perfMon.IncPerf(InstantPerf.SpamLevelFlaggedInSubject)
            Dim msg As String = "RewriteSubject"
            LogMessage(msg, DEBUG_LEVEL)

            ' Re-write the message subject with the spam tag and score = subject line + dirty bit + report
            subjectTag = Replace(subjectTag, "__HITS__", CStr(report.score))
            ' __HITS__ and __REQD__ in subject_tag are replaced by the score and the engine's
            ' threshold.
            subjectTag = Replace(subjectTag, "__REQD__", CStr(report.threshold))
            recItem.Fields.Item("urn:schemas:mailheader:subject").Value = subjectTag & recItem.Fields("urn:schemas:mailheader:subject").Value
            perfMon.IncPerf(InstantPerf.SubjectRewrittenForSpam)
        End If
    End Sub

    Private Sub AddSpamLevelHeader(ByRef recItem As Object, ByRef report As interop.spamc.SpamReport, Optional ByVal usecdo As Boolean = True)
        If Not regSpamLevelStars = 0 Then
            Dim starstring As String
            Dim msg As String = "AddSpamLevelHeader"
            LogMessage(msg, DEBUG_LEVEL)

            If (report.score > 0) Then
                ' One character per whole point of score. Example: 7.9 gives "*******", and a
                ' score of 0 or below gives an empty header. Only the first character of
                ' spam_level_char is used.
                starstring = New String(CChar(regSpamLevelChar), CInt(Int(report.score)))
            Else
                starstring = ""
            End If

            If usecdo Then
                recItem.Fields.Item("urn:schemas:mailheader:X-Spam-Level").Value = starstring
            Else
                AddSMTPHeader("X-Spam-Level", starstring, recItem)
            End If
        End If
    End Sub

    Private Sub AddSpamCheckerHeader(ByVal recitem As Object, ByVal usecdo As Boolean)
        If usecdo Then
            recitem.Fields.Item("urn:schemas:mailheader:X-Spam-Checker-Version").Value = _
              "ZenleRen SpamKiller for Microsoft Exchange Small Business 2.0"
        Else
            AddSMTPHeader("X-Spam-Checker-Version", "ZenleRen SpamKiller for Microsoft Exchange Small Business 2.0", recitem)
        End If
    End Sub


    'Instead of Moving or deleting the email, tag it with headers.
    'Modification to allow CF_BEGIN_SUBMIT support
    Private Function ProcessSpam(ByRef msginfo As MessageInfo, ByRef report As interop.spamc.SpamReport) As Boolean
        Dim funcTimer As PTimer = timer.StartTimer("ProcessSpam")
        Dim msg As String = "ProcessSpam " + msginfo.bstrUrl
        LogMessage(msg, DEBUG_LEVEL)
        ProcessSpam = False

        'MoveTo is -special-, lowest value it can be is 5.
        Dim threshold As Decimal = DEFAULT_THRESHOLD
        ' Tagging threshold: move_to_user when it is above zero, otherwise 5. Example:
        ' move_to_user 7 and a score of 6.5 leave the subject alone.
        If regMoveToUser > 0 Then threshold = CDec(regMoveToUser)

        ' A move_to_system of 0 turns the shared folder off. Above it, the message is copied and
        ' deleted, and the tagging below never runs.
        If (regMoveToSystem <> 0) And report.score >= regMoveToSystem Then
            'Finally here because errors bubble a message back in DeliverIt and we try twice
            MoveToSystemJunk(msginfo, report)
            ProcessSpam = True
        Else
            msg = "attach report"
            LogMessage(msg, DEBUG_LEVEL)

            ' Header updating is only necessary when it is not
            ' going to the JunkEmail folder.
            AddSpamCheckerHeader(msginfo.recItem, False)

            ' These write into the item's own transport headers (usecdo False) because the item
            ' stays where it is.
            RewriteSubject(msginfo.recItem, regSubjectTag, report, threshold)
            AttachReport(msginfo.recItem, report, threshold, False)
            AddSpamLevelHeader(msginfo.recItem, report, False)
            ' One Update commits the subject and the header changes together before any move.
            msginfo.recItem.Fields.Update()

            'If its over the to-be-tagged threshold, move it too
            If (regMoveToUser <> 0) And report.score >= regMoveToUser Then
                ' With the defaults (move_to_user 5, attach_report 2), a score of 6.2 is tagged,
                ' gets its report and is then moved to the user's Junk Mail.
                MoveToUserJunk(msginfo)
            End If
        End If

        msg = "Process Spam done"
        LogMessage(msg, DEBUG_LEVEL)
        funcTimer.StopTimer()
    End Function

#Region "Event Handles"

    'RFC 822 section 3.2 says that multi line headers are folded using
    'a CRLF WSP pair.  We can safely use this pair as a folding text
    'boundary.
    'RFC 822 section 4.1 specifies that zero or one blank line may separate
    'the headers from the body.  *Regardless* of a blank line, the receiving
    'code must guess where the headers end and the body begins.  If we detect
    'a date header in the body, we will assume a missing break and attempt to
    'resolve.

    'revised and tested against rfc2822, no signiificant changes.
    Private Function IsExchangeEmail(ByRef msginfo As MessageInfo) As Boolean
        Dim funcTimer As PTimer = timer.StartTimer("IsExchangeEmail")
        Dim msg As String = "IsExchangeEmail"
        LogMessage(msg, DEBUG_LEVEL)

        'find end of headers.
        Dim endheader As Integer = msginfo.MessageText.IndexOf(vbCrLf & vbCrLf)
        ' Throwing here ends scanning for this message. ProcessMailDelivery logs it and lets
        ' delivery go on.
        If endheader < 0 Then Throw New System.Exception("Message not RFC compliant -- no end of headers")

        Dim dateidx As Integer 'find the first date tag.  If it is in the body, the hdrs are already defined.
        If msginfo.MessageText.StartsWith("Date:") Then
            dateidx = 0
        Else
            dateidx = msginfo.MessageText.IndexOf(vbCrLf & "Date:")
            ' A Date: line after the first blank line belongs to the body, so it does not count as
            ' a header.
            If dateidx > endheader Then dateidx = -1
        End If

        Dim testDate As String = CType(msginfo.recItem.Fields("urn:schemas:mailheader:date").Value, String)
        ' True only when the raw headers carry no Date: line but the store still has a date value.
        ' Such messages are not sent to the spam engine.
        If dateidx = -1 And testDate <> "" Then
            IsExchangeEmail = True 'Good.
        Else
            IsExchangeEmail = False
        End If

        msg = "IsExchangeEmail: " + CStr(IsExchangeEmail) + ": " & msginfo.recItem.Source
        LogMessage(msg, DEBUG_LEVEL)
        funcTimer.StopTimer()
    End Function


    'Always call (commit/abort) when message processed.
    Public Function ProcessMailDelivery(ByRef msginfo As MessageInfo) As Boolean
        Dim funcTimer As PTimer = timer.StartTimer("ProcessMailDelivery")

        'We fail open.
        ProcessMailDelivery = True
        Dim sAccepted As Boolean = False
        Dim SClient As interop.spamc.ISpamClient = Nothing
        ' Nothing below assigns False, so delivery proceeds even when scanning throws. Errors are
        ' only logged.
        Try
            Dim msg As String = "Begin ProcessMailDelivery"
            LogMessage(msg, DEBUG_LEVEL)

            ' Only look at emails going into the inbox, because that message is shared.
            If (IsInbox(msginfo.bstrUrl)) Then
                perfMon.IncPerf(InstantPerf.ProcessedInInbox)
                RestartMailsProcessed += 1
                msg = "Got an inbox"
                LogMessage(msg, DEBUG_LEVEL)

                ' Import and Manage the user's contacts.
                Contact.ImportContacts(msginfo)

                ' Get the Message text from the IRecord interface.
                msginfo.MessageText = GetMessage(msginfo.recItem)

                'Get the body and iterate through the headers.
                If IsExchangeEmail(msginfo) = False Then
                    msg = "Message is : " + msginfo.MessageText
                    LogMessage(msg, DEBUG_LEVEL)

                    Dim report As New interop.spamc.SpamReport
                    If report Is Nothing Then Throw New Exception("Report is nothing")

                    SClient = GetSpamClient(msginfo.username)

                    Dim throttle As New SpamcThrottle(SClient, msginfo, report)

                    SClient.ProcessMessage(msginfo.MessageText, msginfo.username, report)
                    msg = "Processed message: " & msginfo.bstrUrl & _
                          vbCrLf & "Score: " & report.score & "/" & report.threshold
                    LogMessage(msg, INFO_LEVEL)
                    ProcessSpam(msginfo, report)
                    msg = "Report:" + report.report
                    LogMessage(msg, INFO_LEVEL)
                    PutSpamClient(SClient)
                End If
            End If
        Catch
            Try
                ' This is skipped when the success path already returned the client, because
                ' PutSpamClient set SClient to Nothing.
                If Not SClient Is Nothing Then PutSpamClient(SClient)
            Catch
            End Try

            HandleError(Err)
        End Try

        ' Note - if we return False, this causes the event to fail.
        ' DeliverIt will then try to redeliver the event.
        ' If any events fail more than three times, they will be
        ' passed nProceed=False instead of nProceed=True when Commit
        ' or Abort is called.
        funcTimer.StopTimer()
    End Function

    Public Sub HandleError(ByRef err As ErrObject)
        Dim msg As String
        msg = "ProcessMailDelivery Fail: " + CStr(err.Number) + ":" + err.Source + _
              ":" + err.Description
        LogMessage(msg, ERROR_LEVEL)

        Dim trappedException As Exception = err.GetException
        If Not trappedException Is Nothing Then
            msg = "Exception detail:" + trappedException.Message + ":" _
              + trappedException.StackTrace
            LogMessage(msg, ERROR_LEVEL)
        End If
    End Sub

    Private Sub CheckLicensing()
        Dim expired As Short
        Dim trial As Short
        nailite.IsSpamKillerLicensed(trial, expired)

        Dim msg As String = "Licensing: trial : " + CStr(IsTrial) + " expired : " + CStr(expired)
        LogMessage(msg, DEBUG_LEVEL)
        ' expired 0 means not expired, and trial 0 means not a trial.
        IsRegistered = expired = 0 '0 == not expired
        IsTrial = trial > 0 '0 == not trial
    End Sub

    ' CF_BEGIN_SUBMIT support
    Public Function ProcessBeginSave(ByRef pEventInfo As interop.exoledb.IExStoreEventInfo, ByRef bstrURLItem As String, ByRef lFlags As Integer) As Boolean
        Dim nProceed As Boolean = True
        ' IsRegistered starts True and is changed only by CheckLicensing.
        If IsRegistered Then ' Make sure registration check has passed.
            Dim funcTimer As PTimer = timer.StartTimer("ProcessBeginSave")
            Dim pEvent As New MessageInfo

            pEvent.bstrUrl = bstrURLItem

            ' After MSG_RESTART_LIMIT inbox messages, every client is marked for replacement. The
            ' licence is rechecked here only while in trial.
            If RestartMailsProcessed >= MSG_RESTART_LIMIT Then
                If IsTrial Then CheckLicensing()
                RestartMailsProcessed = 0
                ResetSpamcList()
            End If
            Dim msg As String = "Begin ProcessBeginSave : " + bstrURLItem + " Flags: " + CStr(lFlags)
            LogMessage(msg, DEBUG_LEVEL)

            ' Link in the message from the newmail event.
            Try
                Dim dispInfo As interop.exoledb.IExStoreDispEventInfo = pEventInfo
                pEvent.SetRecItem(dispInfo.EventRecord)
            Catch
                msg = "Exception assigning pDispEventInfo: " + bstrURLItem
                LogMessage(msg, DEBUG_LEVEL)
                ' Returning True lets the save go ahead unscanned.
                Return True 'Allow the change and hope for the best.
            End Try

            'EDK says we always receive IsNew on meetings and mail.  This is not true
            'Received new meeting requests do not have the Is_NEW set when CF_DELTA fires
            'and CF_SAVE eventually fires with the flag set.  Setting of this flag is
            'delayed.  For this reason we need to code for and double check for IsNew().
            ' CF_BEGIN_SUBMIT support
            If pEvent.IsMessage() And ((lFlags And 8) = 8) Or pEvent.IsContact() Then
                ' And binds tighter than Or, so this branch is reached for messages with the 8 bit
                ' set in lFlags and for every contact whatever the flags.
                pEvent.username = GetUserFromURLItem(bstrURLItem)
                pEvent.user = GetUserFromUsername(pEvent.username)
                ' allusers_protection 1 enables everyone. Otherwise the user must be in the
                ' configured group, directly or through nested groups.
                If IsEnabled(pEvent.user, pEvent.username) Then
                    If pEvent.IsMessage() Then
                        nProceed = ProcessMailDelivery(pEvent)
                    ElseIf pEvent.IsContact() Then
                        nProceed = Contact.ProcessContactSave(pEvent)
                    End If

                    msg = "Timers: " + timer.GetTimers()
                    LogMessage(msg, INFO_LEVEL)
                    funcTimer.StopTimer()
                End If
            End If
            msg = "Begin ProcessBeginSave done."
            LogMessage(msg, DEBUG_LEVEL)
        Else
            Dim msg As String = "Product not registered, not processing."
            LogMessage(msg, ERROR_LEVEL)
        End If
        Return nProceed
    End Function

    Private Function GetUserFromUsername(ByVal username As String) As interop.activeds.IADsUser
        Dim funcTimer As PTimer = timer.StartTimer("GetUserFromUsername")
        ' Given the username, get the user object from AD.
        Dim msg As String = "GetUserFromUsername " + username
        LogMessage(msg, DEBUG_LEVEL)

        GetUserFromUsername = Nothing

        'prepare connection using adodb
        Dim userConnection As New ADODB.Connection
        If userConnection Is Nothing Then Throw New Exception("ADODB.Connection creation failed")
        Dim goCommand As New ADODB.Command
        If goCommand Is Nothing Then Throw New Exception("ADODB.Command creation failed")
        userConnection.Provider = "ADsDSOObject"
        userConnection.Open("ADs Provider")

        'create selection statement for this user, and store domain specific settings into ArrayList
        Dim userselection As String = "<GC://" & varDomainNC & ">;(&(objectClass=user)(mail=" & EscapeLdapFilterValue(username) & "@*));adspath,cn;subtree"

        ' Matches any user whose mail starts with the username followed by @, in any domain. Only
        ' the first record is used.
        goCommand.ActiveConnection = userConnection
        goCommand.CommandText = userselection
        Dim rs As ADODB.Recordset = goCommand.Execute
        ' An unknown user throws. ProcessBeginSave does not catch it.
        If rs.RecordCount = 0 Then
            userConnection.Close()
            Throw New Exception("User " + username + " was not found in Active Directory. Searched: " + userselection)
        End If

        While Not rs.EOF

            'get user account setting from domain.
            GetUserFromUsername = CType(GetObject(CType(rs.Fields("adspath").Value, String)), interop.activeds.IADsUser)

            ' We only check against the first member found. Should only be 1 anyways.
            Exit While
        End While
        rs.Close()
        rs = Nothing
        goCommand = Nothing
        userConnection.Close()
        userConnection = Nothing
        funcTimer.StopTimer()
    End Function

    ' CF_BEGIN_SUBMIT support
    Public Sub ProcessCommitSave(ByRef pEventInfo As interop.exoledb.IExStoreEventInfo, ByRef bstrURLItem As String, ByRef lFlags As Integer)
    End Sub


    ' CF_BEGIN_SUBMIT support
    Public Sub ProcessAbortSave(ByRef pEventInfo As interop.exoledb.IExStoreEventInfo, ByRef bstrURLItem As String, ByRef lFlags As Integer)
    End Sub

    Private Function GetUserFromURLItem(ByVal url As String) As String
        'Note: Email address and username used interchangeably.
        'url name should be
        '		<backstore>/MBX/username/...

        Dim funcTimer As PTimer = timer.StartTimer("GetUserFromURLItem")
        Dim msg As String = "GetUserFromURLItem " + url
        LogMessage(msg, DEBUG_LEVEL)

        Dim endIdx As Integer
        Dim begIdx As Integer
        Dim username As String

        ' The name comes back in lower case. Example: ".../MBX/User/Inbox/a.EML" gives "user".
        url = url.ToLower() 'lets not worry about case sensitivity.
        begIdx = url.IndexOf("/mbx/") + 5 '5 is the size of "/mbx/"
        endIdx = url.IndexOf("/", begIdx)
        If endIdx = -1 Then
            ' A url with nothing after the user name takes the rest of the string as its end.
            endIdx = url.Length
        End If
        ' Without "/mbx/", IndexOf's -1 gives 4.
        If begIdx < 5 Then
            Throw New Exception("MBX not in urlstring. : " + url)
        Else
            username = url.Substring(begIdx, endIdx - begIdx)
        End If
        funcTimer.StopTimer()
        Return username
    End Function

#End Region

    ' AD cache was used for contact processing before. We use the tracking contacts to track
    ' the user's contacts so we don't need to search AD all the time. As of now, we only use
    ' the enabled users cache to cache users that have SpamKiller ESB enabled. The clearADCache
    ' thread clears out this cache.
    Public Sub InitADCache()
        ' The cache-clearing thread is started only when enable_ad_cache is above zero.
        If regEnableADCache > 0 Then
            Dim clearADCacheThread As New System.Threading.Thread(AddressOf ClearADCache)
            clearADCacheThread.Start()
        End If
    End Sub

    Public Sub ClearADCache()
        Do While True
            Try
                System.Threading.Monitor.Enter(EnabledUsers)
                ' Wait releases the lock while it sleeps and retakes it before Clear. The timeout
                ' is in milliseconds, so the default 1440 * 1000 * 60 = 86,400,000 ms is 24 hours,
                ' making cache_timeout a count of minutes. It must stay at or below 35791 for the
                ' product to fit in an Integer.
                System.Threading.Monitor.Wait(EnabledUsers, regCacheTimeout * 1000 * 60)
                Dim msg As String = "Clearing AD Cache."
                LogMessage(msg, DEBUG_LEVEL)
                EnabledUsers.Clear()
                System.Threading.Monitor.Exit(EnabledUsers)
            Catch
                Dim msg As String = "Error in ClearADCache: " + Err.Description + " " _
                  + Err.GetException.StackTrace
                LogMessage(msg, ERROR_LEVEL)
            End Try
        Loop
    End Sub

    Public Sub LogMessage(ByRef msg As String, ByVal level As Integer)
        Dim weHoldMutex As Boolean = False
        Try
            ' Levels: 1 error, 5 info, 10 debug. A message is written when its level is at or
            ' below log_level, which defaults to 1 (errors only).
            If level <= LogLevel Then
                ' The named mutex is shared by every process on the machine. After a 60 second
                ' timeout the line is still written, without the lock.
                If myLogLockoutMutex.WaitOne(60000, False) Then
                    weHoldMutex = True
                End If
                ' Errors also go to the Application event log.
                If level = ERROR_LEVEL Then
                    Diagnostics.EventLog.WriteEntry("SpamKiller ESB", msg, EventLogEntryType.Error)
                End If
                'Grab time once so we are closer to sync on msgs
                Dim currentTime As DateTime = DateTime.Now
                Dim installLocation As String
                Dim tempIntro As String = currentTime.ToShortDateString & _
                  "=" & currentTime.ToLongTimeString & "." & currentTime.Millisecond & ":: "
                installLocation = CType(RegKey.GetValue(INSTALL_PATH_KEY, DEFAULT_INSTALL_PATH), String)
                ' The file is opened and closed for each line so that other holders of the mutex
                ' can append between writes.
                FileOpen(LogHandle, installLocation + "\" + LogFile, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
                PrintLine(LogHandle, tempIntro & msg)
                FileClose(LogHandle)

                myLogLockoutMutex.ReleaseMutex()
                weHoldMutex = False
            End If
        Catch
            If weHoldMutex Then myLogLockoutMutex.ReleaseMutex()
        End Try
    End Sub

    Private Sub RestartServer()
        Dim msg As String = "RestartServer"
        LogMessage(msg, DEBUG_LEVEL)
        Dim catalog As New interop.comadmin.COMAdminCatalog
        ' This shuts down the COM+ application named "SpamKiller ESB", which ends this process
        ' with it.
        catalog.ShutdownApplication("SpamKiller ESB")
    End Sub

End Module
