Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports SpamAssassinSink
Imports Xunit

''' <summary>
''' The sink on the seed after the installer ran: the users group holds alice, and bob through a
''' nested group; carol is outside. The licence is refused, so the jobs past that check are called
''' the way ProcessBeginSave calls them.
''' </summary>
Public Class SinkTests
    ''' <summary>
    ''' Root URL of the example.com mailboxes. Lay and the tests append "user/folder/name" to it,
    ''' and Stubs.StoreItem.PathOf maps the result to a file in the store.
    ''' </summary>
    Private Const Mailboxes As String = "file://./backofficestorage/example.com/MBX/"
    ''' <summary>
    ''' Spam sample body: every test that lays it in a group member's Inbox expects the message to
    ''' end up tagged in a junk folder.
    ''' </summary>
    Private Const Gtube As String = "XJS*C4JDBQADN1.NSBN3*2IDNEN*GTUBE-STANDARD-ANTI-UBE-TEST-EMAIL*C.34X"
    Private Const Users As String = "CN=Users,DC=corp,DC=example,DC=com"
    ''' <summary>
    ''' xUnit builds a new class instance per test, so each test gets its own store home from
    ''' StubsHome.Fresh. Items and the directory append resolve their paths against it.
    ''' </summary>
    Private ReadOnly Home As String = StubsHome.Fresh()
    ''' <summary>
    ''' Key the module reads settings from and writes counters under; Stat, LogFile and UsersPrefs
    ''' all read it. CreateSubKey also opens the key when it already exists.
    ''' </summary>
    Private ReadOnly Key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Network Associates\SpamKiller ESB")

    Public Sub New()
        ' Adds two groups: the users group lists Alice and Helpdesk, and Helpdesk lists Bob. Bob
        ' is a member only through nesting, and Carol is in neither. The leading vbLf keeps the
        ' new entries apart from the file's last line.
        File.AppendAllText(Path.Combine(Home, "directory.ldif"), vbLf &
            "dn: CN=SpamKiller Users," & Users & vbLf & "objectClass: group" & vbLf & "sAMAccountName: SpamKiller Users" & vbLf &
            "member: CN=Alice Archer," & Users & vbLf & "member: CN=Helpdesk," & Users & vbLf & vbLf &
            "dn: CN=Helpdesk," & Users & vbLf & "objectClass: group" & vbLf & "sAMAccountName: Helpdesk" & vbLf &
            "member: CN=Bob Baker," & Users & vbLf)
        ' Level 5 lets INFO lines such as the OnRegister one reach the log. Deleting the log next
        ' leaves each test asserting only on its own lines.
        Key.SetValue("log_level", 5)
        File.Delete(LogFile)
        ' The spam client keeps the rules path it started with; the users' prefs start empty.
        If Directory.Exists(UsersPrefs) Then Directory.Delete(UsersPrefs, True)
        ' A fresh store is a fresh server: nobody's contacts are imported yet.
        EventHandlerModule.ContactsImportedUsers.Clear()
    End Sub

    Private ReadOnly Property LogFile As String
        Get
            ' GetValue returns Object, so Path.Combine gets the install path through late binding
            ' to String.
            Return Path.Combine(Key.GetValue("InstallPath"), "StoreSink.log")
        End Get
    End Property

    Private ReadOnly Property UsersPrefs As String
        Get
            ' Per-user prefs sit under the rules path in one folder per user name, each holding a
            ' user_prefs file (see Prefs).
            Return Path.Combine(Key.GetValue("RulesPath"), "users")
        End Get
    End Property

    Private Function Stat(ByVal name As String) As Integer
        ' Counters are stored as "<name>_stat" values, and a missing one reads as 0. Counts pile
        ' up across tests, so tests take a count before the save and compare with count + 1 after.
        Return CInt(Key.GetValue(name & "_stat", 0))
    End Function

    Private Shared Function Message(ByVal subject As String, ByVal body As String, Optional ByVal dated As Boolean = True) As String
        ' With dated False the Date header is left out, which the internal-mail test relies on. A
        ' new Message-ID on each call keeps every message distinct.
        Return "From: sender@outside.example" & vbCrLf & "To: someone@example.com" & vbCrLf & "Subject: " & subject & vbCrLf &
            IIf(dated, "Date: Mon, 1 Jan 2024 10:00:00 +0000" & vbCrLf, "") & "Message-ID: <" & Guid.NewGuid().ToString("N") & "@outside.example>" &
            vbCrLf & vbCrLf & body & vbCrLf
    End Function

    ''' <summary>Lays an item into a folder of a user's mailbox, as the store saves it; gives its URL.</summary>
    Private Shared Function Lay(ByVal folder As String, ByVal name As String, ByVal text As String) As String
        Dim url As String = Mailboxes & folder & "/" & name
        ' The folder's directory must already exist for this write, which is why tests create
        ' Drafts and Deleted Items first.
        File.WriteAllText(Stubs.StoreItem.PathOf(url), text)
        Return url
    End Function

    Private Function Item(ByVal url As String) As String
        Return File.ReadAllText(Stubs.StoreItem.PathOf(url))
    End Function

    Private Function Items(ByVal folder As String) As String()
        ' Reads the folder directly from the store directory and skips its ".folder" entry. A
        ' missing folder reads as empty, so Assert.Empty holds before any junk folder was made.
        Dim dir As String = Path.Combine(Home, "store/example.com/MBX", folder)
        If Not Directory.Exists(dir) Then Return New String() {}
        Return Directory.GetFiles(dir).Where(Function(f) Path.GetFileName(f) <> ".folder").Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    Private Function Prefs(ByVal user As String) As String
        Dim file As String = Path.Combine(UsersPrefs, user, "user_prefs")
        ' An absent prefs file reads as "", so DoesNotContain holds for a user whose prefs were
        ' never written.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Private Shared Function CallModule(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' The module's functions are private and shared, so they are reached by reflection. An
        ' unknown name makes GetMethod return Nothing, and the Invoke call then throws.
        Return GetType(EventHandlerModule).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>What ProcessBeginSave does past the licence check for a new item, by the module's own functions.</summary>
    Private Shared Sub SaveBehindTheCheck(ByVal url As String)
        ' Same order as ProcessBeginSave: the record is loaded first, then the user is resolved
        ' from the URL, and only then can IsEnabled check group membership.
        Dim info As New MessageInfo With {.bstrUrl = url}
        info.SetRecItem(New interop.exoledb.StoreEventInfo(url).EventRecord)
        info.username = CallModule("GetUserFromURLItem", url)
        info.user = CallModule("GetUserFromUsername", info.username)
        ' Only enabled users reach the message or contact jobs. An item that is neither a message
        ' nor a contact is passed over.
        If CallModule("IsEnabled", info.user, info.username) Then
            If info.IsMessage() Then
                EventHandlerModule.ProcessMailDelivery(info)
            ElseIf info.IsContact() Then
                Contact.ProcessContactSave(info)
            End If
        End If
    End Sub

    <Fact>
    Public Sub OnSyncSaveWithTheRefusedLicenceLeavesTheMessageAsItWas()
        Dim url As String = Lay("alice/Inbox", "offer.eml", Message("Offer", Gtube))
        Dim before As String = Item(url)
        Dim info As New interop.exoledb.StoreEventInfo(url)
        Dim sink As interop.exoledb.IExStoreSyncEvents = CreateObject("SpamAssassinEnterprise.NewMailSink")
        ' &H1000009 is &H1000000 + 8 + 1, so the bit test in OnSyncSave passes and
        ' ProcessBeginSave runs. The refused licence stops it before any change, and Aborted stays
        ' False.
        sink.OnSyncSave(info, url, &H1000009)
        Assert.Equal(before, Item(url))
        Assert.False(info.Aborted)
        Assert.Contains("Product not registered, not processing.", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub RegisterIsLogged()
        ' Register only logs, so any URL works here. This one has the shape of a system mailbox's
        ' event registration path.
        Dim url As String = "file://./backofficestorage/ADMIN/example.com/MBX/SystemMailbox{3F2B8C61-5D4E-4A7B-9C1D-2E6F8A0B4C17}/StoreEvents/GlobalEvents/SpamKillerNewMailEvent"
        Dim sink As interop.exoledb.ICreateRegistration = New SpamAssassinNewMailSink
        sink.Register(New interop.exoledb.StoreEventInfo(url), url, 0)
        Assert.Contains("OnRegister: " & url, File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub ASpammyMessageIsTaggedAndMovedToJunkMailWithTheDefaults()
        Dim processed As Integer = Stat("mails_processed"), moved As Integer = Stat("moved_to_user")
        Dim url As String = Lay("alice/Inbox", "offer.eml", Message("Offer", Gtube))
        SaveBehindTheCheck(url)
        ' The move takes the file out of the Inbox and leaves exactly one copy in Junk Mail. The
        ' subject stays "Offer" because regRewriteSubject defaults to 0.
        Assert.False(File.Exists(Stubs.StoreItem.PathOf(url)))
        Dim junk As String = Assert.Single(Items("alice/Junk Mail"))
        Assert.Contains(vbCrLf & "X-Spam-Checker-Version: ", junk)
        Assert.Contains(vbCrLf & "X-SpamReport: ", junk)
        ' Contains only shows that the level header has at least five stars.
        Assert.Contains(vbCrLf & "X-Spam-Level: *****", junk)
        Assert.Contains("Subject: Offer" & vbCrLf, junk)
        Assert.Equal(processed + 1, Stat("mails_processed"))
        Assert.Equal(moved + 1, Stat("moved_to_user"))
    End Sub

    <Fact>
    Public Sub WithMoveToSystemASpammyMessageGoesTaggedToThePublicJunkFolder()
        Dim moved As Integer = Stat("moved_to_system")
        Dim url As String = Lay("alice/Inbox", "offer.eml", Message("Offer", Gtube))
        ' These settings are shared module fields, so Finally puts them back to 0 even when the
        ' save throws. With regMoveToSystem at 10, the message goes to the public junk folder
        ' instead of the user's.
        EventHandlerModule.regMoveToSystem = 10
        EventHandlerModule.regRewriteSubject = 1
        Try
            SaveBehindTheCheck(url)
        Finally
            EventHandlerModule.regMoveToSystem = 0
            EventHandlerModule.regRewriteSubject = 0
        End Try
        Assert.False(File.Exists(Stubs.StoreItem.PathOf(url)))
        Assert.Empty(Items("alice/Junk Mail"))
        ' Combined with "store/example.com/MBX", "../Public Folders/Junk Mail" reaches the public
        ' folder tree beside the mailboxes.
        Dim junk As String = Assert.Single(Items("../Public Folders/Junk Mail"))
        Assert.Contains(vbCrLf & "X-Spam-Checker-Version: ", junk)
        Assert.Contains(vbCrLf & "Subject: ***SPAM***Offer" & vbCrLf, junk)
        Assert.Equal(moved + 1, Stat("moved_to_system"))
    End Sub

    <Fact>
    Public Sub WithRewriteSubjectASpammySubjectIsTaggedAndCounted()
        Dim found As Integer = Stat("spams_found"), changed As Integer = Stat("subjects_changed")
        Dim url As String = Lay("alice/Inbox", "offer.eml", Message("Offer", Gtube))
        EventHandlerModule.regRewriteSubject = 1
        Try
            SaveBehindTheCheck(url)
        Finally
            EventHandlerModule.regRewriteSubject = 0
        End Try
        Assert.Contains("Subject: ***SPAM***Offer" & vbCrLf, Assert.Single(Items("alice/Junk Mail")))
        ' One rewritten spam raises two counters: spams_found and subjects_changed.
        Assert.Equal(found + 1, Stat("spams_found"))
        Assert.Equal(changed + 1, Stat("subjects_changed"))
    End Sub

    <Fact>
    Public Sub WithAPoolSizeOfZeroOneSpamClientStillScans()
        ' The pool size is written before InitSpamClient re-reads it. Finally deletes the value
        ' and reinitialises the client, so later tests get the default pool.
        Key.SetValue("spamd_pool_size", 0)
        CallModule("InitSpamClient")
        Try
            SaveBehindTheCheck(Lay("alice/Inbox", "offer.eml", Message("Offer", Gtube)))
        Finally
            Key.DeleteValue("spamd_pool_size")
            CallModule("InitSpamClient")
        End Try
        Assert.Single(Items("alice/Junk Mail"))
    End Sub

    <Fact>
    Public Sub APlainMessageStaysInTheInboxWithItsSubjectAndBody()
        Dim url As String = Lay("alice/Inbox", "lunch.eml", Message("Lunch", "Shall we meet at noon?"))
        SaveBehindTheCheck(url)
        Dim text As String = Item(url)
        ' A clean message also gets the checker headers, written back into the same item. The
        ' EndsWith check shows the blank-line separator and the body survive as laid.
        Assert.Contains(vbCrLf & "X-Spam-Checker-Version: ", text)
        Assert.Contains("Subject: Lunch" & vbCrLf, text)
        Assert.EndsWith(vbCrLf & vbCrLf & "Shall we meet at noon?" & vbCrLf, text)
        Assert.Empty(Items("alice/Junk Mail"))
    End Sub

    <Fact>
    Public Sub InternalMailOtherFoldersAndUsersOutsideTheGroupAreLeftAloneButNestedMembersAreNot()
        ' Three items the sink must leave alone: an undated message, a message in Drafts rather
        ' than the Inbox, and mail for Carol, who is outside the group. Their texts are taken
        ' before the saves so equality proves that nothing changed.
        Dim internal As String = Lay("alice/Inbox", "internal.eml", Message("Offer", Gtube, False))
        Directory.CreateDirectory(Path.Combine(Home, "store/example.com/MBX/alice/Drafts"))
        Dim draft As String = Lay("alice/Drafts", "draft.eml", Message("Offer", Gtube))
        Dim outside As String = Lay("carol/Inbox", "offer.eml", Message("Offer", Gtube))
        Dim texts As String() = {Item(internal), Item(draft), Item(outside)}
        ' Bob is laid after the snapshot because his message is the only one expected to move.
        Dim nested As String = Lay("bob/Inbox", "offer.eml", Message("Offer", Gtube))
        For Each url As String In {internal, draft, outside, nested}
            SaveBehindTheCheck(url)
        Next
        Assert.Equal(texts, {Item(internal), Item(draft), Item(outside)})
        Assert.Empty(Items("alice/Junk Mail"))
        Assert.Empty(Items("carol/Junk Mail"))
        Assert.Single(Items("bob/Junk Mail"))
    End Sub

    <Fact>
    Public Sub TheFirstInboxMailImportsTheContactsOnce()
        ' A person item with three addresses. Saving the first Inbox mail after it copies them
        ' into Alice's prefs.
        Dim dave As String = Lay("alice/Contacts", "dave.eml", "contentclass: urn:content-classes:person" & vbCrLf &
            "email1: dave@partner.example" & vbCrLf & "email2: d.d@partner.example" & vbCrLf & "email3: dd@partner.example" & vbCrLf & vbCrLf)
        SaveBehindTheCheck(Lay("alice/Inbox", "one.eml", Message("Lunch", "Noon?")))
        Assert.Contains("dave@partner.example", Prefs("alice"))
        Assert.Contains("d.d@partner.example", Prefs("alice"))

        ' Also after a restart: the Inbox carries the flag.
        EventHandlerModule.ContactsImportedUsers.Clear()
        Lay("alice/Contacts", "erin.eml", "contentclass: urn:content-classes:person" & vbCrLf & "email1: erin@partner.example" & vbCrLf & vbCrLf)
        SaveBehindTheCheck(Lay("alice/Inbox", "two.eml", Message("Lunch", "Noon?")))
        Assert.DoesNotContain("erin@partner.example", Prefs("alice"))

        ' The import kept each address as the baseline, so a changed first address swaps just that one.
        File.WriteAllText(Stubs.StoreItem.PathOf(dave), Item(dave).Replace("email1: dave@", "email1: david@"))
        SaveBehindTheCheck(dave)
        Assert.DoesNotContain("dave@partner.example", Prefs("alice"))
        For Each address In {"david@partner.example", "d.d@partner.example", "dd@partner.example"}
            Assert.Contains(address, Prefs("alice"))
        Next
    End Sub

    <Fact>
    Public Sub AContactSavedInContactsSwapsItsAddressAndOneMovedOutTakesItsAddressesOut()
        Directory.CreateDirectory(Path.Combine(UsersPrefs, "alice"))
        ' Prefs start with the old address, and the contact's SPAMASSASSIN_ENT_CONTACT_EMAIL1
        ' field names it as its previous address, so saving swaps old for new.
        File.WriteAllText(Path.Combine(UsersPrefs, "alice/user_prefs"), "whitelist_from old@partner.example" & vbLf)
        Dim url As String = Lay("alice/Contacts", "dave.eml", "contentclass: urn:content-classes:person" & vbCrLf &
            "email1: new@partner.example" & vbCrLf & "SPAMASSASSIN_ENT_CONTACT_EMAIL1: old@partner.example" & vbCrLf & vbCrLf)
        SaveBehindTheCheck(url)
        Assert.Contains("new@partner.example", Prefs("alice"))
        Assert.DoesNotContain("old@partner.example", Prefs("alice"))

        Directory.CreateDirectory(Path.Combine(Home, "store/example.com/MBX/alice/Deleted Items"))
        Dim moved As String = Mailboxes & "alice/Deleted Items/dave.eml"
        ' Moving the file into Deleted Items and saving it there stands for a contact moved out of
        ' Contacts, which takes its addresses out of prefs.
        File.Move(Stubs.StoreItem.PathOf(url), Stubs.StoreItem.PathOf(moved))
        SaveBehindTheCheck(moved)
        Assert.DoesNotContain("new@partner.example", Prefs("alice"))

        ' Moved back, it puts its address in again.
        File.Move(Stubs.StoreItem.PathOf(moved), Stubs.StoreItem.PathOf(url))
        ' Saving it back in Contacts puts the address in again.
        SaveBehindTheCheck(url)
        Assert.Contains("new@partner.example", Prefs("alice"))
    End Sub
End Class
