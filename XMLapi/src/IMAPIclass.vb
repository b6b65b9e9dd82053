' Reads mail from an IMAP folder with the Chilkat library and turns messages whose subject starts
' with a given prefix into XML files in a local directory. setSettings must be called first,
' because both readers connect with the server, folder, user, password and port it stores in the
' fields. readMailTest only shows sender and subject of the first messages. readMail searches for
' unseen messages, writes XML found in the plain-text body or saves .xml attachments, and can flag
' the fetched messages deleted and expunge them. Progress goes to the main status log and errors
' to the error log.
Imports XMLapi.Globals
Imports Chilkat
Public Class IMAPIclass
    ''' <summary>
    ''' Connection settings shared by both readers; they stay empty until setSettings runs.
    ''' </summary>
    Private ServerAddress As String = ""
    Private Folder As String = ""
    Private UserName As String = ""
    Private Password As String = ""
    Private port As String = ""

    ''' <summary>
    ''' Every value is trimmed so stray spaces in stored settings don't reach the server, and an
    ''' empty folder falls back to Inbox so SelectMailbox always gets a name.
    ''' </summary>
    Public Sub setSettings(ServerAddress2 As String, FOlder2 As String, UserName2 As String, Password2 As String, port2 As String)
        ServerAddress = Trim(ServerAddress2)
        Folder = Trim(FOlder2)
        If Folder = "" Then Folder = "Inbox"
        UserName = Trim(UserName2)
        Password = Trim(Password2)
        port = Trim(port2)
    End Sub


    ''' <summary>
    ''' Interactive check of the stored settings: each failing step shows LastErrorText in a message
    ''' box and stops, and on success one box lists From and Subject of the fetched messages.
    ''' </summary>
    Public Sub readMailTest()
        Dim imap As New Chilkat.Imap()


        Dim success As Boolean = imap.UnlockComponent("IMAP_UNLOCK_CODE")
        If (success <> True) Then
            MsgBox(imap.LastErrorText)
            Exit Sub
        End If

        main.LogToStatus("Logging into:" & ServerAddress, 0)
        ' Port has to be set before Connect, since Connect opens the connection on it.
        imap.Port = port
        success = imap.Connect(ServerAddress)
        If (success <> True) Then
            MsgBox(imap.LastErrorText)
            Exit Sub
        End If

        main.LogToStatus("  username:" & UserName, 0)
        success = imap.Login(Tools.Text.StripHidden(UserName, 0), Password)
        If (success <> True) Then
            MsgBox(imap.LastErrorText & " for User:'" & UserName & "'")
            ' The extra hint appears only when the server's error text contains this exact phrase.
            If imap.LastErrorText.Contains("Invalid credentials (Failure)") Then
                MsgBox("To resolve this log into GMail, then access your USER settings, and the 'Security' tab.  Next enable 'allow less secure apps'")
            End If
            Exit Sub
        End If


        ' Set after login, so the 60-second read timeout covers the select and fetch calls that
        ' follow.
        imap.ReadTimeout = 60

        main.LogToStatus("  reading folder:" & Folder, 0)
        success = imap.SelectMailbox(Folder)
        If (success <> True) Then
            MsgBox(imap.LastErrorText)
            Exit Sub
        End If

        main.LogToStatus("  message count:" & imap.NumMessages, 0)

        Dim bundle As EmailBundle
        Dim startAt As Long = 1
        Dim NumberOfMessages As Long = 10
        ' Fetches by sequence number: messages 1 through 10 of the selected folder, or fewer when
        ' the folder holds less.
        bundle = imap.FetchSequence(startAt, NumberOfMessages)
        If (bundle Is Nothing) Then
            MsgBox(imap.LastErrorText)
            Exit Sub
        End If

        Dim txt As String = ""
        Dim i As Long
        For i = 0 To bundle.MessageCount - 1
            Dim email As Chilkat.Email = bundle.GetEmail(i)
            ' A message with neither sender nor subject ends the listing rather than being
            ' skipped, so later messages aren't shown.
            If email.From = "" And email.Subject = "" Then Exit For

            txt = txt & "From:" & email.From & vbCrLf
            txt = txt & "Subject:" & email.Subject & vbCrLf
        Next

        MsgBox(txt)

        imap.Disconnect()
    End Sub


    ''' <summary>
    ''' Prefix is compared case-insensitively with the start of the subject, so an empty prefix
    ''' matches every message. fileCount returns only the number of bodies written as XML; saved
    ''' attachments aren't counted there.
    ''' </summary>
    Public Sub readMail(Prefix As String, SaveInDirectory As String, AndDelete As Boolean, ByRef fileCount As Long)
        Dim imap As Chilkat.Imap = New Chilkat.Imap()
        ' Reset first so that every early exit reports zero files.
        fileCount = 0
        Dim success As Boolean
        ' Numbers the saved attachments across the whole run, keeping renamed files apart.
        Dim fileNumber As Long = 0

        success = imap.UnlockComponent("IMAP_UNLOCK_CODE")
        If success = False Then
            Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
            Exit Sub
        End If

        main.LogToStatus("Logging into:" & ServerAddress, 0)
        imap.Port = port
        success = imap.Connect(ServerAddress)
        If success = False Then
            Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
            main.LogToStatus("IMAPI Server details are invalid, cannot login to check e-mail", 0)
            Exit Sub
        End If

        main.LogToStatus("  username:" & UserName, 0)
        success = imap.Login(UserName, Password)
        If (success <> True) Then
            Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
            main.LogToStatus("IMAPI UserName/Password invalid, cannot login to check e-mail", 0)
            main.LogToStatus("To resolve this log into GMail, then access your USER settings, and the 'Security' tab.  Next enable 'allow less secure apps'", 0)
            Exit Sub
        End If
        imap.ReadTimeout = 60

        main.LogToStatus("  reading folder:" & Folder, 0)
        success = imap.SelectMailbox(Folder)
        If (success <> True) Then
            Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
            main.LogToStatus("IMAPI cannot read folder '" & Folder & "', cannot login to check e-mail", 0)
            Exit Sub
        End If


        Dim msgSet As MessageSet
        Dim bundle2 As EmailBundle = New EmailBundle()

        ' The True argument makes the set hold UIDs rather than sequence numbers, and FetchBundle
        ' takes that set as it is.
        msgSet = imap.Search("UNSEEN", True)

        bundle2 = imap.FetchBundle(msgSet)
        If (bundle2 Is Nothing) Then
            Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
            main.LogToStatus("IMAPI cannot read folder '" & Folder & "', cannot login to check e-mail", 0)
            Exit Sub
        End If

        main.LogToStatus("  message count:" & bundle2.MessageCount, 0)
        ' With nothing unseen the session ends here, so nothing is flagged or expunged.
        If bundle2.MessageCount = 0 Then
            main.LogToStatus("  No messages in mailbox", 0)
            imap.Disconnect()
            Exit Sub
        End If

        Dim txt As String = ""
        Dim himport As Long = 0
        ' secondCount restarts at zero whenever the clock's second changes, giving bodies written
        ' within the same second distinct names: three in one second get _0000, _0001 and _0002.
        Dim secondCount As Long = 0
        Dim prevSecond As Long = 0
        Dim i2 As Long
        For i2 = 0 To bundle2.MessageCount - 1
            Dim email As Chilkat.Email = bundle2.GetEmail(i2)
            If email.From = "" And email.Subject = "" Then Exit For

            If UCase(Prefix) = UCase(Left(email.Subject, Len(Prefix))) Then
                'this should be an inbox with import emails in it.
                Dim XMLimport As String = Trim(email.GetPlainTextBody)
                ' Takes only the text between the opening and closing tags named by
                ' settings.XMLrecordName; an empty result means the body holds no record, and the
                ' attachments are tried instead.
                Dim XMLdata As String = Tools.Tags.HTMLGetSection("<" & settings.XMLrecordName & ">", XMLimport, "</" & settings.XMLrecordName & ">", "", 0)
                If XMLdata = "" Then
                    Dim FilesWasProcessed As Boolean = False
                    If email.NumAttachments > 0 Then
                        Dim i As Integer
                        For i = 0 To email.NumAttachments - 1
                            ' Only the part after the last backslash, slash or colon is kept, so
                            ' an attachment named a/b\c.xml is saved as c.xml directly in
                            ' SaveInDirectory.
                            Dim filename As String = LocalFileName(imap.GetMailAttachFilename(email, i))
                            If filename.ToUpper.EndsWith(".XML") Then
                                Debug.WriteLine(filename)
                                ' LastMethodSuccess reflects GetMailAttachFilename, the last imap
                                ' call made.
                                If imap.LastMethodSuccess = True Then
                                    ' Overwriting is allowed, so the clash check below is what
                                    ' keeps an earlier file from being replaced.
                                    email.OverwriteExisting = True
                                    success = email.SetAttachmentFilename(i, filename)
                                    If My.Computer.FileSystem.FileExists(SaveInDirectory & "\" & filename) Then
                                        ' On a name clash the four-character extension is dropped
                                        ' and a timestamp plus the run's file number are added:
                                        ' orders.xml becomes orders_<timestamp>_3.XML when
                                        ' fileNumber is 3.
                                        Dim filename2 As String = filename.Substring(0, filename.Length - 4)
                                        filename2 &= "_" & Format(Now, "yyyyMMddhhmmss") & "_" & fileNumber & ".XML"
                                        success = email.SetAttachmentFilename(i, filename2)
                                    End If
                                    success = email.SaveAttachedFile(i, SaveInDirectory)
                                    If success = False Then
                                        Tools.logs.LogErrorMessage("IMAPI:SaveAttachedFile " & imap.LastErrorText)
                                        main.LogToStatus("IMAPI cannot SaveAttachedFile to folder '" & SaveInDirectory & "'", 0)
                                        main.LogToStatus("Failed to download XML attachments, see error.log for details.", 0)
                                    Else
                                        FilesWasProcessed = True
                                        fileNumber += 1
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If FilesWasProcessed = False Then
                        main.LogToStatus("e-mail does not contain plain text with XML in its body or .XML attachments.", 0)
                    End If
                Else
                    ' The record is wrapped in its tags again because HTMLGetSection returned only
                    ' the inner text.
                    XMLimport = "<" & settings.XMLrecordName & ">" & XMLdata & "</" & settings.XMLrecordName & ">"
                    If prevSecond <> Now.Second Then
                        prevSecond = Now.Second
                        secondCount = 0
                    End If
                    Tools.file.WriteTextToFile(SaveInDirectory & "\" & Format(Now, "yyyyMMdd_hhmmss") & "_" & Format(secondCount, "0000") & "_" & Tools.file.CleanTextForFilename(email.Subject) & "_.xml", XMLimport, -1, -1)
                    secondCount += 1
                    himport += 1
                End If
            End If

            ' Each message reached in the loop is flagged, whether or not it matched the prefix or
            ' yielded a file, so non-matching mail is removed too.
            If AndDelete = True Then
                success = imap.SetMailFlag(email, "Deleted", 1)
                If (success <> True) Then
                    MsgBox(imap.LastErrorText)
                    Exit Sub
                End If
            End If

        Next

        If AndDelete = True Then
            ' Flagged messages leave the server only through this expunge.
            success = imap.ExpungeAndClose()
            If (success <> True) Then
                Tools.logs.LogErrorMessage("IMAPI:" & imap.LastErrorText)
                Exit Sub
            End If
        End If

        main.LogToStatus("  messages moved to process:" & himport, 0)
        fileCount = himport

        imap.Disconnect()
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash, slash or colon and an empty string for Nothing;
    ''' with no separator LastIndexOfAny gives -1, so Substring(0) keeps the whole name.
    ''' </summary>
    Private Function LocalFileName(name As String) As String
        If name Is Nothing Then Return ""
        Dim pos As Integer = name.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        Return name.Substring(pos + 1)
    End Function


End Class
