' Keeps a mailbox owner's SpamAssassin "whitelist_from" list in step with the email addresses of
' the contacts in their contacts folder. ProcessContactSave runs per saved item. Inside the
' contacts folder it compares each of the three addresses with a copy kept in a custom field and
' swaps changed ones on the list; outside that folder it removes the copied addresses and clears
' them. ImportContacts whitelists the whole folder once per mailbox, then marks the inbox and an
' in-memory cache. Every list change follows GetSpamClient, loadPrefs, edit, savePrefs,
' PutSpamClient.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports SpamAssassinSink.EventHandlerModule


Friend Module Contact

#Region " Shared variables "


#End Region

#Region " One time global intialization "

    Sub New()

    End Sub


#End Region

#Region " IsWhitelisted "

    ''' <summary>
    ''' Custom contact fields holding the address last put on the whitelist for each email slot;
    ''' saves compare against them to tell what changed.
    ''' </summary>
    Const SA_CONTACT_EMAIL1 As String = "SPAMASSASSIN_ENT_CONTACT_EMAIL1"
    Const SA_CONTACT_EMAIL2 As String = "SPAMASSASSIN_ENT_CONTACT_EMAIL2"
    Const SA_CONTACT_EMAIL3 As String = "SPAMASSASSIN_ENT_CONTACT_EMAIL3"

    ''' <summary>
    ''' Skips Nothing, blank or space-containing values and the owner's own address; the owner test
    ''' is an exact, case-sensitive match, so "Me@x" differs from "me@x". addtoList takes an array,
    ''' hence the one-element Object array.
    ''' </summary>
    Private Sub AddEmailToWhitelist(ByRef spamc As interop.spamc.ISpamClient, ByVal email As String, ByVal useremail As String)
        'don't add blank records to the whitelist or permit the user to whitelist himself
        If Not email Is Nothing AndAlso email.Trim <> "" AndAlso (email <> useremail And email.IndexOf(" ") = -1) Then
            Dim tmp(0) As Object
            tmp(0) = email
            spamc.addtoList(tmp, "whitelist_from")
        End If
    End Sub

    ''' <summary>
    ''' Callers test for Nothing before calling; blank values are skipped so nothing empty reaches
    ''' removefromList.
    ''' </summary>
    Private Sub RemoveEmailFromWhitelist(ByRef spamc As interop.spamc.ISpamClient, ByVal email As String)
        If Not email Is Nothing And email.Trim <> "" Then
            Dim tmp(0) As Object
            tmp(0) = email
            spamc.removefromList(tmp, "whitelist_from")
        End If
    End Sub

    ''' <summary>
    ''' Reads the mailbox folder's urn:schemas:httpmail:contacts value and keeps the text after its
    ''' last "/", e.g. ".../user/Contacts" gives "Contacts"; with no "/" LastIndexOf is -1 and the
    ''' whole value is kept. An empty value falls back to "Contacts", while a missing folder returns
    ''' "", which IsContactFolder reads as not a contacts folder.
    ''' </summary>
    Private Function GetContactsName(ByVal url As String) As String
        Dim fold As CDO.Folder
        Dim contacts_name As String = ""
        fold = GetMailboxFolder(url)
        If Not fold Is Nothing Then
            contacts_name = CType(fold.fields("urn:schemas:httpmail:contacts").value, String)
            If contacts_name Is Nothing Or contacts_name = "" Then
                contacts_name = "Contacts"
            Else
                Dim idx As Integer = contacts_name.LastIndexOf("/")
                contacts_name = contacts_name.Substring(idx + 1, contacts_name.Length - (idx + 1))
            End If
        End If
        Return contacts_name
    End Function

    Private Function IsContactFolder(ByVal url As String) As Boolean
        Dim is_contact_folder As Boolean = False
        Dim contacts_name As String = GetContactsName(url)
        If contacts_name <> "" Then
            is_contact_folder = InFolder(url, contacts_name)
        End If
        LogMessage("IsContactFolder: " & is_contact_folder & " : " & url, DEBUG_LEVEL)
        Return is_contact_folder
    End Function

    ''' <summary>
    ''' allow is never set False, so the result is True even after an error. The contact is opened
    ''' over the event's record, so edits go to the item being saved.
    ''' </summary>
    Public Function ProcessContactSave(ByRef msginfo As MessageInfo) As Boolean
        Dim allow As Boolean = True
        LogMessage("Begin ProcessContactSave", DEBUG_LEVEL)
        Dim spamc As interop.spamc.ISpamClient = Nothing

        Try
            Dim contact As New CDO.Person
            contact.datasource.OpenObject(msginfo.recItem, "_Record")
            If IsContactFolder(msginfo.bstrURL) Then

                spamc = GetSpamClient(msginfo.username)
                spamc.loadPrefs(msginfo.username)
                ' The owner's address, passed on so a contact holding it is not whitelisted.
                Dim email As String = CType(msginfo.user.Get("mail"), String)

                'Check for changes to any of the addresses.
                'If a change is encountered remove the old email from the whitelist
                'and add the new email to the whitelist
                Dim e As Object
                ' Each slot is handled alike: if the stored copy differs from the current address,
                ' the copy is removed, the new address added and then stored. E.g. stored "a@x"
                ' with Email now "b@x" removes a@x, adds b@x and stores "b@x"; an unchanged
                ' address makes no list call.
                e = contact.fields(SA_CONTACT_EMAIL1).value
                If e <> contact.Email Then
                    If Not e Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(e, String))
                    AddEmailToWhitelist(spamc, contact.Email, email)
                    contact.fields(SA_CONTACT_EMAIL1).value = contact.Email
                End If
                e = contact.fields(SA_CONTACT_EMAIL2).value
                If e <> contact.Email2 Then
                    If Not e Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(e, String))
                    AddEmailToWhitelist(spamc, contact.Email2, email)
                    contact.fields(SA_CONTACT_EMAIL2).value = contact.Email2
                End If
                e = contact.fields(SA_CONTACT_EMAIL3).value
                If e <> contact.Email3 Then
                    If Not e Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(e, String))
                    AddEmailToWhitelist(spamc, contact.Email3, email)
                    contact.fields(SA_CONTACT_EMAIL3).value = contact.Email3
                End If
                ' If update or save throws, the Catch runs and savePrefs is never reached, so the
                ' list edits are not persisted either.
                contact.fields.update()
                contact.datasource.save()

                spamc.savePrefs()
                PutSpamClient(spamc)

            ElseIf contact.fields(SA_CONTACT_EMAIL1).value <> "" Or contact.fields(SA_CONTACT_EMAIL2).value <> "" Or contact.fields(SA_CONTACT_EMAIL3).value <> "" Then

                ' Reached when the item lies outside the contacts folder but still holds stored
                ' copies, meaning it was whitelisted earlier; other items never touch the spam
                ' client.
                spamc = GetSpamClient(msginfo.username)
                spamc.loadPrefs(msginfo.username)

                'Contact is moved to a non contacts folder, remove the contact from the whitelists
                If Not contact.fields(SA_CONTACT_EMAIL1).value Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(contact.fields(SA_CONTACT_EMAIL1).value, String))
                If Not contact.fields(SA_CONTACT_EMAIL2).value Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(contact.fields(SA_CONTACT_EMAIL2).value, String))
                If Not contact.fields(SA_CONTACT_EMAIL3).value Is Nothing Then RemoveEmailFromWhitelist(spamc, CType(contact.fields(SA_CONTACT_EMAIL3).value, String))
                ' The stored addresses go too, so a move back adds them again.
                contact.fields(SA_CONTACT_EMAIL1).value = ""
                contact.fields(SA_CONTACT_EMAIL2).value = ""
                contact.fields(SA_CONTACT_EMAIL3).value = ""
                contact.fields.update()
                contact.datasource.save()

                spamc.savePrefs()
                PutSpamClient(spamc)

            End If
        Catch
            ' Returns the client even on failure; the inner Try swallows any error from
            ' PutSpamClient so HandleError still runs.
            Try
                If Not spamc Is Nothing Then PutSpamClient(spamc)
            Catch
            End Try
            HandleError(Err)
        End Try

        Return allow
    End Function

    Const CONTACTS_IMPORTED_FLAG As String = "SPAMASSASSIN_ENT_CONTACTS_IMPORTED"

    ''' <summary>
    ''' Opens the inbox read-write from the mailbox part of the record's URL, sets the flag and
    ''' saves it, then records the user in ContactsImportedUsers under its lock.
    ''' </summary>
    Private Function SetContactsImported(ByRef recitem As ADODB.Record, ByRef user As String) As Boolean
        Dim fold As New CDO.Folder
        fold.datasource.open(GetMailboxString(CType(recitem.source, String)) & "/" & InboxString, , interop.ado25.ConnectModeEnum.adModeReadWrite)
        fold.Fields(CONTACTS_IMPORTED_FLAG).Value = True
        fold.Fields.Update()
        fold.DataSource.Save()
        SyncLock ContactsImportedUsers
            ContactsImportedUsers.Add(user, True)
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks the in-memory cache first and reads the inbox flag only on a miss; a hit in the store
    ''' is not cached here, so it is read again next time. Any failure, such as an absent flag,
    ''' gives False and so leads to an import.
    ''' </summary>
    Private Function ContactsImported(ByRef recitem As ADODB.Record, ByRef user As String) As Boolean
        Dim UseFlag As Boolean
        Dim t As PTimer = timer.StartTimer("ContactsImported")
        Try
            If ContactsImportedUsers.Item(user) = Nothing Then
                Dim inbox As New ADODB.Record
                inbox.Open(GetMailboxString(CType(recitem.Source, String)) & "/" & InboxString)
                UseFlag = CType(inbox.Fields(CONTACTS_IMPORTED_FLAG).Value, Boolean)
                inbox.Close()

            Else
                UseFlag = True
            End If
        Catch
            UseFlag = False
        End Try
        t.StopTimer()
        Return UseFlag
    End Function

    ''' <summary>
    ''' Returns True for any user, so only ContactsImported decides whether an import runs.
    ''' </summary>
    Private Function ContactSyncPrefSet(ByRef user As Object) As Boolean
        ContactSyncPrefSet = True
    End Function

    Public Sub ImportContacts(ByRef msginfo As MessageInfo)
        Dim spamc As interop.spamc.ISpamClient = Nothing
        LogMessage("Importing contacts for user: " & msginfo.username, DEBUG_LEVEL)
        Try

            If ContactSyncPrefSet(msginfo.user) AndAlso Not ContactsImported(msginfo.recItem, msginfo.username) Then
                Dim t As PTimer = timer.StartTimer("ImportContacts")
                LogMessage("Importing contacts for user flag not set: " & msginfo.username, INFO_LEVEL)
                ' Cuts the item URL after the mailbox segment: find "MBX", the "/" after it, then
                ' the next "/". E.g. ".../MBX/user/Inbox/item.eml" gives ".../MBX/user", to which
                ' the contacts folder name is appended, forming ".../MBX/user/Contacts".
                Dim idx As Integer = msginfo.bstrURL.IndexOf("MBX")
                idx = msginfo.bstrURL.IndexOf("/", idx)
                idx = msginfo.bstrURL.IndexOf("/", idx + 1)
                Dim contact_name As String = GetContactsName(msginfo.bstrURL)
                Dim contact_url As String = msginfo.bstrURL.Substring(0, idx) & "/" & contact_name
                Dim rec As New ADODB.Record
                Dim conn As ADODB.Connection = CType(CreateObject("ADODB.Connection"), ADODB.Connection)
                Dim rs As ADODB.Recordset = CType(CreateObject("ADODB.RecordSet"), ADODB.Recordset)

                ' Shallow traversal lists only items directly in the contacts folder, not its
                ' subfolders; column 0, DAV:href, opens each contact below.
                Dim sqlString As String = "" _
                    & "Select ""DAV:href"", ""urn:schemas:contacts:email1""" _
                    & "," & """urn:schemas:contacts:email2""" _
                    & "," & """urn:schemas:contacts:email3"" " _
                    & "FROM scope ('shallow traversal of """ & contact_url & """')"

                conn.Provider = "Exoledb.DataSource"

                spamc = GetSpamClient(msginfo.username)
                spamc.loadPrefs(msginfo.username)

                conn.Open(contact_url)

                Dim user As String = CType(msginfo.user.Get("mail"), String)
                With rs
                    .Open(sqlString, CType(conn, Object))
                    Do While Not .EOF
                        Dim contact As New CDO.Person
                        ' A contact that fails to open or save is skipped silently, so one bad
                        ' item doesn't stop the import.
                        Try
                            contact.datasource.open(CType(rs.Fields(0).Value, String))
                            ' The copy is stored whenever the address is not Nothing, even if
                            ' AddEmailToWhitelist filtered it out, as with the owner's own
                            ' address.
                            AddEmailToWhitelist(spamc, contact.Email, user)
                            If Not contact.Email Is Nothing Then contact.Fields(SA_CONTACT_EMAIL1).Value = contact.Email
                            AddEmailToWhitelist(spamc, contact.Email2, user)
                            If Not contact.Email2 Is Nothing Then contact.Fields(SA_CONTACT_EMAIL2).Value = contact.Email2
                            AddEmailToWhitelist(spamc, contact.Email3, user)
                            If Not contact.Email3 Is Nothing Then contact.Fields(SA_CONTACT_EMAIL3).Value = contact.Email3
                            ' The stored addresses are the baseline the contact's next save compares with.
                            contact.Fields.Update()
                            contact.DataSource.Save()
                        Catch
                        End Try
                        .MoveNext()
                    Loop
                    .Close()
                End With
                conn.Close()


                ' The flag is set only after the list is saved; any earlier exception skips
                ' SetContactsImported, so the import is retried on a later call.
                spamc.savePrefs()
                PutSpamClient(spamc)

                SetContactsImported(msginfo.recItem, msginfo.username)
                t.StopTimer()
            End If
        Catch
            Try
                If Not spamc Is Nothing Then PutSpamClient(spamc)
            Catch
            End Try
            ' Errors are logged and not rethrown, so the caller carries on.
            LogMessage("Error in in sync creation: " & Err.Description & ":" & Err.GetException.StackTrace, ERROR_LEVEL)
        End Try
    End Sub

#End Region

End Module
