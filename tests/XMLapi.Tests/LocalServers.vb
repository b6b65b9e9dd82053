Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Test servers on loopback, started once for MailAndSftpTests (as root): Debian's dovecot (IMAP
''' with STARTTLS on a self-signed certificate, one passwd-file user, a Maildir here) and a private
''' OpenSSH sshd (password login of the local user xmlapisftp that .ci/run creates).
''' </summary>
Public Class LocalServers
    Implements IDisposable

    Public Const MailUser As String = "xmlapi", MailPassword As String = "secret"
    Public Const SftpUser As String = "xmlapisftp", SftpPassword As String = "XmlApiTest1"
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "XMLapiServers_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Maildir As String = Dir & "/mail", Remote As String = Dir & "/remote"
    Public ReadOnly ImapPort As Integer = FreePort(), SshPort As Integer = FreePort()
    Private ReadOnly servers As New List(Of Process)

    Public Sub New()
        For Each d As String In {Dir & "/run", Maildir & "/new", Maildir & "/cur", Maildir & "/tmp", Remote}
            Directory.CreateDirectory(d)
        Next
        Run("openssl", $"req -x509 -newkey ec -pkeyopt ec_paramgen_curve:prime256v1 -nodes -subj /CN=localhost -keyout {Dir}/key.pem -out {Dir}/cert.pem")
        Run("ssh-keygen", $"-q -t ed25519 -N """" -f {Dir}/hostkey")
        ' Dovecot refuses mail access as root, so the mail user is nobody.
        Run("chown", $"-R 65534:65534 {Maildir}")
        Run("chown", $"{SftpUser} {Remote}")
        File.WriteAllText(Dir & "/users", $"{MailUser}:{{PLAIN}}{MailPassword}:65534:65534::{Dir}")
        File.WriteAllText(Dir & "/dovecot.conf", $"base_dir = {Dir}/run
log_path = {Dir}/dovecot.log
protocols = imap
listen = 127.0.0.1
ssl_cert = <{Dir}/cert.pem
ssl_key = <{Dir}/key.pem
passdb {{
  driver = passwd-file
  args = {Dir}/users
}}
userdb {{
  driver = passwd-file
  args = {Dir}/users
}}
mail_location = maildir:{Maildir}
service imap-login {{
  inet_listener imap {{
    port = {ImapPort}
  }}
  inet_listener imaps {{
    port = 0
  }}
}}
")
        File.WriteAllText(Dir & "/sshd_config", $"ListenAddress 127.0.0.1:{SshPort}
HostKey {Dir}/hostkey
PidFile {Dir}/sshd.pid
UsePAM no
Subsystem sftp internal-sftp
")
        Directory.CreateDirectory("/run/sshd")
        servers.Add(Start("/usr/sbin/dovecot", $"-F -c {Dir}/dovecot.conf"))
        servers.Add(Start("/usr/sbin/sshd", $"-D -f {Dir}/sshd_config"))
        For Each port As Integer In {ImapPort, SshPort}
            WaitFor(port)
        Next
    End Sub

    ''' <summary>Puts a message (headers after From, a blank line, body) in the Maildir: unread, or in cur with flags such as "S".</summary>
    Public Sub Mail(message As String, Optional flags As String = Nothing)
        Dim name As String = Guid.NewGuid.ToString("N")
        File.WriteAllText(If(flags Is Nothing, $"{Maildir}/new/{name}", $"{Maildir}/cur/{name}:2,{flags}"), "From: orders@example.com" & vbLf & message)
    End Sub

    ''' <summary>The messages left in the mailbox.</summary>
    Public Function Messages() As String()
        Return Directory.GetFiles(Maildir & "/new").Concat(Directory.GetFiles(Maildir & "/cur")).ToArray
    End Function

    Private Shared Function Start(exe As String, args As String) As Process
        Return Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
    End Function

    Private Shared Sub Run(exe As String, args As String)
        Start(exe, args).WaitForExit()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Sub WaitFor(port As Integer)
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New Exception("No server came up on port " & port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Chilkat.Unlock.UnlockedForTests = False
        For Each p As Process In servers
            Run("kill", p.Id.ToString)
            p.WaitForExit(5000)
        Next
        Try
            Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
