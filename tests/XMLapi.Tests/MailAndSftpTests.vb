Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports XMLapi
Imports XMLapi.Globals

''' <summary>Fetching XML files into the IN folder by mail (dovecot) and SFTP (OpenSSH), both on loopback.</summary>
Public Class MailAndSftpTests
    Inherits ProgramTestBase
    Implements IClassFixture(Of LocalServers)

    Private ReadOnly srv As LocalServers
    ''' <summary>
    ''' Its subject starts with the "XML" prefix set in the constructor. The first test expects the
    ''' saved file to hold only the record from &lt;sage50Data&gt; on, without the "Order: " text
    ''' before it, and its name to end in "_XML order_.xml".
    ''' </summary>
    Private Const Order As String = "Subject: XML order" & vbLf & vbLf & "Order: <sage50Data><Customer><CuCode>M1</CuCode></Customer></sage50Data>"

    ''' <summary>
    ''' xUnit builds this class again for every test but gives each one the same fixture. The files
    ''' left in new and cur by an earlier test are therefore deleted here, and the mail and SFTP
    ''' settings are pointed at the fixture's ports.
    ''' </summary>
    Public Sub New(servers As LocalServers)
        srv = servers
        For Each f As String In srv.Messages
            File.Delete(f)
        Next
        With SystemSettings.ImportFromMail
            .bymail_incoming_server = "127.0.0.1"
            .bymail_incoming_port = srv.ImapPort
            .bymail_username = LocalServers.MailUser
            .bymail_password = LocalServers.MailPassword
            .bymail_subject_prefix = "XML"
            ' With this set, every unread message the fetch reads is deleted, whether its subject
            ' matches the prefix or not, as the first test's last assertion shows.
            .bymail_delete_message = True
        End With
        With SystemSettings.ImportFromSFTP
            .HostName = "127.0.0.1"
            .Port = srv.SshPort
            .UserName = LocalServers.SftpUser
            .Password = LocalServers.SftpPassword
            .folder = srv.Remote
        End With
        ' The jobs read the settings as the program loads them from its file.
        SystemSettings.save()
        SystemSettings.LoadSettings(SystemSettings, SystemSettings.Paths.Settings & "\50_XML_API_Settings.xml", "", "")
    End Sub

    <Fact>
    Public Sub MailSavesXmlFromBodiesAndAttachmentsAndDeletesTheMessages()
        ' The flag is set again by each test that needs it, because LocalServers.Dispose and the
        ' refusal test set it back to False.
        Chilkat.Unlock.UnlockedForTests = True
        srv.Mail(Order)
        srv.Mail("Subject: xml files
MIME-Version: 1.0
Content-Type: multipart/mixed; boundary=b

--b
Content-Type: text/plain

Files attached.
--b
Content-Type: text/xml
Content-Disposition: attachment; filename=data.xml

<sage50Data><Customer><CuCode>M2</CuCode></Customer></sage50Data>
--b
Content-Type: text/plain
Content-Disposition: attachment; filename=notes.txt

notes
--b--
")
        srv.Mail("Subject: Other" & vbLf & vbLf & "<sage50Data><Customer><CuCode>M3</CuCode></Customer></sage50Data>")
        ' The "S" flag puts this message in cur as already read. The fetch skips it, and it is the
        ' single message left at the end.
        srv.Mail("Subject: XML read before" & vbLf & vbLf & "<sage50Data><Customer><CuCode>M4</CuCode></Customer></sage50Data>", "S")
        ' An existing data.xml in IN must survive. The attachment of the same name is then saved
        ' as data_..._0.XML while this file keeps "older".
        File.WriteAllText(InDir & "\data.xml", "older")

        MainForm.getMail()

        ' Each entry is "name:content", so a single Contains check matches the file name and the
        ' content together.
        Dim saved As String() = Directory.GetFiles(InDir).Select(Function(f) Path.GetFileName(f) & ":" & File.ReadAllText(f)).ToArray
        ' The three files are M1 from the body, M2 from the attachment, and the earlier data.xml.
        ' M3's subject lacks the prefix, M4 was read before, and notes.txt is not saved.
        Assert.Equal(3, saved.Length)
        Assert.Contains(saved, Function(s) s.EndsWith("_XML order_.xml:<sage50Data><Customer><CuCode>M1</CuCode></Customer></sage50Data>"))
        Assert.Contains("data.xml:older", saved)
        Assert.Contains(saved, Function(s) s.StartsWith("data_") AndAlso s.EndsWith("_0.XML:<sage50Data><Customer><CuCode>M2</CuCode></Customer></sage50Data>"))
        ' Every unread message is deleted; the one read before stays.
        Assert.EndsWith(":2,S", Assert.Single(srv.Messages))
    End Sub

    <Fact>
    Public Sub MailTestListsTheMessagesAndLeavesThemUnread()
        Chilkat.Unlock.UnlockedForTests = True
        srv.Mail(Order)
        srv.Mail("Subject: Other" & vbLf & vbLf & "text")
        Dim imapi As New IMAPIclass
        With SystemSettings.ImportFromMail
            imapi.setSettings(.bymail_incoming_server, .bymail_folder, .bymail_username, .bymail_password, .bymail_incoming_port)
        End With

        ' readMailTest reports the messages through message boxes. MessagesShownBy closes each box
        ' so the call can return, and it gathers their text.
        Dim shown As String = MessagesShownBy(AddressOf imapi.readMailTest)

        Assert.Contains("From:orders@example.com" & vbCrLf & "Subject:XML order" & vbCrLf, shown)
        Assert.Contains("From:orders@example.com" & vbCrLf & "Subject:Other" & vbCrLf, shown)
        ' Messages in new carry no flags in their name, and only read ones in cur end in "S". Two
        ' unflagged files therefore mean listing marked nothing read.
        Assert.Equal(2, srv.Messages.Count(Function(f) Not f.EndsWith("S")))
    End Sub

    <Fact>
    Public Sub MailWithoutTheUnlockLogsTheRefusalAndSavesNothing()
        Chilkat.Unlock.UnlockedForTests = False
        srv.Mail(Order)

        MainForm.getMail()

        Assert.Empty(Directory.GetFiles(InDir))
        ' The refusal goes to the first error log with the "IMAPI:" prefix, and no file reaches
        ' IN.
        Assert.Contains("IMAPI:The component is not unlocked", File.ReadAllText(LogDirectory & "\Error1.log"))
    End Sub

    <Fact>
    Public Sub SftpDownloadsTheRemoteFolderIntoINAndRemovesTheFilesThere()
        Chilkat.Unlock.UnlockedForTests = True
        File.WriteAllText(srv.Remote & "/a.xml", "<a/>")
        File.WriteAllText(srv.Remote & "/b.xml", "<b/>")
        Directory.CreateDirectory(srv.Remote & "/sub")

        ' The settings screen's test leaves the files on the server.
        Assert.Equal(2, getSFTPFiles(True))
        Assert.Equal(3, Directory.GetFileSystemEntries(srv.Remote).Length)
        Assert.Equal(2, getSFTPFiles(False))

        Assert.Equal("<a/>", File.ReadAllText(InDir & "\a.xml"))
        Assert.Equal("<b/>", File.ReadAllText(InDir & "\b.xml"))
        ' Only the folder is left, so the download takes the files and leaves sub-folders where
        ' they are.
        Assert.Equal({srv.Remote & "/sub"}, Directory.GetFileSystemEntries(srv.Remote))
    End Sub

    ''' <summary>Runs action and returns the text of the message boxes it showed, closing each (Mono's message box keeps its text in msgbox_text).</summary>
    Private Shared Function MessagesShownBy(action As Action) As String
        Dim shown As String = ""
        ' This is the Windows Forms timer, so Tick runs on this thread. It fires while a modal
        ' message box pumps its own loop, and can close each box as it appears.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' The open forms are copied to an array first, because Close
                                   ' changes Application.OpenForms during the loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If f.GetType.Name = "MessageBoxForm" Then
                                           ' msgbox_text is a private field, read by reflection.
                                           ' Forms of any other type name are left open and add
                                           ' nothing.
                                           shown &= f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' action runs here on the test thread. Using then disposes the timer, which stops the
            ' ticks.
            action()
        End Using
        Return shown
    End Function
End Class
