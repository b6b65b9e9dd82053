' Stand-in replacement for the commercial mail/SFTP/HTTP component: hands the work on to MailKit/SSH.NET/the framework.
Imports System.Collections.Generic
Imports System.IO
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MailKit.Security
Imports MimeKit

Namespace Chilkat

    ''' <summary>IMAP client over MailKit. Failures return False/Nothing and set LastErrorText.</summary>
    Public Class Imap
        Public LastErrorText As String = ""
        Public LastMethodSuccess As Boolean
        Public Port As Integer = 993
        Private _client As New ImapClient()
        Private _folder As IMailFolder
        Private _readTimeout As Integer = 30

        Public Sub New()
            ' A local test server may use a self-signed certificate, so any certificate is accepted.
            _client.ServerCertificateValidationCallback = Function(s, c, ch, e) True
            _client.Timeout = _readTimeout * 1000
        End Sub

        ''' <summary>Seconds to wait for the server.</summary>
        Public Property ReadTimeout As Integer
            Get
                Return _readTimeout
            End Get
            Set(value As Integer)
                _readTimeout = value
                _client.Timeout = If(value > 0, value * 1000, -1)
            End Set
        End Property

        Public ReadOnly Property NumMessages As Integer
            Get
                Return If(_folder Is Nothing, 0, _folder.Count)
            End Get
        End Property

        Public Function UnlockComponent(code As String) As Boolean
            ' The code argument is ignored and the result comes from Unlock.Check alone, whereas
            ' Chilkat's UnlockComponent takes the code as its unlock key.
            LastMethodSuccess = Unlock.Check(LastErrorText)
            Return LastMethodSuccess
        End Function

        Private Function Run(action As Action) As Boolean
            Return Unlock.Run(action, LastErrorText, LastMethodSuccess)
        End Function

        Public Function Connect(host As String) As Boolean
            ' TLS depends on the port alone. Port 993 starts TLS at once, and any other port
            ' leaves the choice to MailKit (Auto). Chilkat's Imap instead follows its Ssl and
            ' StartTls properties, which this stub lacks.
            Dim options As SecureSocketOptions = If(Port = 993, SecureSocketOptions.SslOnConnect, SecureSocketOptions.Auto)
            Return Run(Sub() _client.Connect(host, Port, options))
        End Function

        Public Function Login(user As String, password As String) As Boolean
            Return Run(Sub() _client.Authenticate(user, password))
        End Function

        Public Function SelectMailbox(name As String) As Boolean
            Return Run(Sub()
                           Dim f As IMailFolder = If(String.Equals(name, "INBOX", StringComparison.OrdinalIgnoreCase), _client.Inbox, _client.GetFolder(name))
                           f.Open(FolderAccess.ReadWrite)
                           _folder = f
                       End Sub)
        End Function

        ''' <summary>Searches the selected mailbox with an IMAP search string; the set holds UIDs.</summary>
        Public Function Search(criteria As String, bUid As Boolean) As MessageSet
            Dim result As MessageSet = Nothing
            Run(Sub()
                    Dim uids As IList(Of UniqueId)
                    Select Case UCase(Trim(criteria))
                        Case "UNSEEN" : uids = _folder.Search(SearchQuery.NotSeen)
                        Case "ALL", "" : uids = _folder.Search(SearchQuery.All)
                        Case Else : uids = CType(_folder, ImapFolder).Search(criteria).UniqueIds
                    End Select
                    ' Each id added is a UID whatever bUid says. Chilkat's Search returns sequence
                    ' numbers when bUid is False.
                    result = New MessageSet()
                    For Each u As UniqueId In uids
                        result.Ids.Add(u.Id)
                    Next
                End Sub)
            Return result
        End Function

        ''' <summary>Fetches the messages whose UIDs are in the set and marks them seen.</summary>
        Public Function FetchBundle(ms As MessageSet) As EmailBundle
            If ms Is Nothing Then
                LastErrorText = "No message set."
                LastMethodSuccess = False
                Return Nothing
            End If
            Dim bundle As New EmailBundle()
            If Not Run(Sub()
                           For Each id As UInteger In ms.Ids
                               Dim uid As New UniqueId(id)
                               bundle.Items.Add(New Email(_folder.GetMessage(uid), id, Me))
                               ' Seen is always set here, since the stub has no PeekMode.
                               ' Chilkat's Imap fetches without changing flags when PeekMode is
                               ' True.
                               _folder.Store(uid, New StoreFlagsRequest(StoreAction.Add, MessageFlags.Seen) With {.Silent = True})
                           Next
                       End Sub) Then Return Nothing
            Return bundle
        End Function

        ''' <summary>Fetches up to count messages from sequence number startSeq (1-based), leaving flags as they are.</summary>
        Public Function FetchSequence(startSeq As Integer, count As Integer) As EmailBundle
            Dim bundle As New EmailBundle()
            If Not Run(Sub()
                           Dim first As Integer = Math.Max(startSeq, 1) - 1
                           Dim last As Integer = Math.Min(first + count, _folder.Count) - 1
                           If last < first Then Exit Sub
                           For Each s As IMessageSummary In _folder.Fetch(first, last, MessageSummaryItems.UniqueId)
                               bundle.Items.Add(New Email(_folder.GetMessage(s.UniqueId), s.UniqueId.Id, Me))
                           Next
                       End Sub) Then Return Nothing
            Return bundle
        End Function

        Public Function GetMailAttachFilename(email As Email, index As Integer) As String
            Dim name As String = Nothing
            Run(Sub() name = email.AttachmentName(index))
            Return name
        End Function

        ''' <summary>Sets (value 1) or clears (0) a flag on the message by its UID: Seen, Deleted, Answered, Flagged, Draft, or a keyword.</summary>
        Public Function SetMailFlag(email As Email, flagName As String, value As Integer) As Boolean
            Return Run(Sub()
                           Dim action As StoreAction = If(value <> 0, StoreAction.Add, StoreAction.Remove)
                           Dim flag As MessageFlags
                           Dim request As StoreFlagsRequest
                           If [Enum].TryParse(flagName.TrimStart("\"c), True, flag) AndAlso flag <> MessageFlags.None AndAlso flag <> MessageFlags.UserDefined Then
                               request = New StoreFlagsRequest(action, flag)
                           Else
                               request = New StoreFlagsRequest(action, New String() {flagName})
                           End If
                           request.Silent = True
                           _folder.Store(New UniqueId(email.Uid), request)
                       End Sub)
        End Function

        ''' <summary>Removes the messages flagged Deleted and closes the mailbox.</summary>
        Public Function ExpungeAndClose() As Boolean
            Return Run(Sub()
                           _folder.Close(True)
                           _folder = Nothing
                       End Sub)
        End Function

        Public Function Disconnect() As Boolean
            Return Run(Sub() If _client.IsConnected Then _client.Disconnect(True))
        End Function
    End Class

    ''' <summary>A set of message UIDs.</summary>
    Public Class MessageSet
        Public ReadOnly Ids As New List(Of UInteger)
        Public ReadOnly Property Count As Integer
            Get
                Return Ids.Count
            End Get
        End Property
    End Class

    Public Class EmailBundle
        Friend ReadOnly Items As New List(Of Email)
        Public ReadOnly Property MessageCount As Integer
            Get
                Return Items.Count
            End Get
        End Property
        ''' <summary>0-based; Nothing when out of range.</summary>
        Public Function GetEmail(index As Integer) As Email
            If index < 0 OrElse index >= Items.Count Then Return Nothing
            Return Items(index)
        End Function
    End Class

    ''' <summary>One fetched message, carrying its UID. Attachment failures also set the owning Imap's LastErrorText.</summary>
    Public Class Email
        Public ReadOnly Uid As UInteger
        Public OverwriteExisting As Boolean = True
        Public LastErrorText As String = ""
        Private ReadOnly _message As MimeMessage
        Private ReadOnly _owner As Imap
        Private ReadOnly _attachments As New List(Of MimeEntity)
        Private ReadOnly _names As New List(Of String)

        Friend Sub New(message As MimeMessage, uid As UInteger, owner As Imap)
            _message = message
            Me.Uid = uid
            _owner = owner
            For Each a As MimeEntity In message.Attachments
                _attachments.Add(a)
                Dim name As String = If(TryCast(a, MimePart)?.FileName, TryCast(a, MessagePart)?.ContentDisposition?.FileName)
                _names.Add(If(name, "attachment" & _names.Count + 1))
            Next
        End Sub

        Public ReadOnly Property From As String
            Get
                Return _message.From.ToString()
            End Get
        End Property

        Public ReadOnly Property Subject As String
            Get
                Return If(_message.Subject, "")
            End Get
        End Property

        Public ReadOnly Property NumAttachments As Integer
            Get
                Return _attachments.Count
            End Get
        End Property

        Public Function GetPlainTextBody() As String
            Return If(_message.TextBody, "")
        End Function

        Friend Function AttachmentName(index As Integer) As String
            Return _names(index)
        End Function

        Public Function SetAttachmentFilename(index As Integer, fileName As String) As Boolean
            If index < 0 OrElse index >= _names.Count Then Return Fail("No attachment at index " & index & ".")
            _names(index) = fileName
            Return True
        End Function

        ''' <summary>Writes the decoded attachment to dirPath under its (possibly renamed) file name.</summary>
        Public Function SaveAttachedFile(index As Integer, dirPath As String) As Boolean
            If index < 0 OrElse index >= _names.Count Then Return Fail("No attachment at index " & index & ".")
            Try
                Dim target As String = Path.Combine(dirPath, Path.GetFileName(_names(index)))
                If File.Exists(target) AndAlso Not OverwriteExisting Then Return Fail("File already exists: " & target)
                Using stream As FileStream = File.Create(target)
                    Dim part As MimePart = TryCast(_attachments(index), MimePart)
                    If part IsNot Nothing Then
                        part.Content.DecodeTo(stream)
                    Else
                        CType(_attachments(index), MessagePart).Message.WriteTo(stream)
                    End If
                End Using
                Return True
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
        End Function

        Private Function Fail(text As String) As Boolean
            LastErrorText = text
            If _owner IsNot Nothing Then _owner.LastErrorText = text
            Return False
        End Function
    End Class

End Namespace
