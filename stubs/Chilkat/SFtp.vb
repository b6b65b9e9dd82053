' Stand-in replacement for the commercial mail/SFTP/HTTP component: hands the work on to MailKit/SSH.NET/the framework.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Namespace Chilkat

    ''' <summary>
    ''' SFTP client over SSH.NET with password authentication. Handles are strings naming an open
    ''' directory ("dir:N") or an open remote file stream ("file:N").
    ''' </summary>
    Public Class SFtp
        Public LastErrorText As String = ""
        Public LastMethodSuccess As Boolean
        Private _host As String
        Private _port As Integer = 22
        Private _client As SftpClient
        Private _nextHandle As Integer = 0
        Private ReadOnly _dirs As New Dictionary(Of String, String)
        Private ReadOnly _files As New Dictionary(Of String, Stream)

        Public Function UnlockComponent(code As String) As Boolean
            ' The code argument is ignored and the result comes from Unlock.Check alone, whereas
            ' Chilkat's UnlockComponent takes the code as its unlock key.
            LastMethodSuccess = Unlock.Check(LastErrorText)
            Return LastMethodSuccess
        End Function

        Private Function Run(action As Action) As Boolean
            Return Unlock.Run(action, LastErrorText, LastMethodSuccess)
        End Function

        ''' <summary>Checks that the host answers on the port; the SSH session starts at AuthenticatePw.</summary>
        Public Function Connect(host As String, port As Integer) As Boolean
            Return Run(Sub()
                           _host = host
                           _port = If(port > 0, port, 22)
                           Using tcp As New TcpClient()
                               tcp.Connect(_host, _port)
                           End Using
                       End Sub)
        End Function

        Public Function AuthenticatePw(login As String, password As String) As Boolean
            Return Run(Sub()
                           _client = New SftpClient(_host, _port, login, password)
                           _client.Connect()
                       End Sub)
        End Function

        Public Function InitializeSftp() As Boolean
            ' Only checks that AuthenticatePw left a connected client. SftpClient.Connect there
            ' has already opened the SFTP channel, which in Chilkat is the work of InitializeSftp
            ' itself.
            Return Run(Sub()
                           If _client Is Nothing OrElse Not _client.IsConnected Then Throw New InvalidOperationException("Not authenticated.")
                       End Sub)
        End Function

        Private Function NewHandle(kind As String) As String
            _nextHandle += 1
            Return kind & ":" & _nextHandle
        End Function

        Public Function OpenDir(path As String) As String
            Dim handle As String = Nothing
            Run(Sub()
                    If Not _client.GetAttributes(path).IsDirectory Then Throw New IOException("Not a directory: " & path)
                    handle = NewHandle("dir")
                    _dirs(handle) = path
                End Sub)
            Return handle
        End Function

        ''' <summary>Lists the directory opened by OpenDir (names only, without . and ..).</summary>
        Public Function ReadDir(handle As String) As SFtpDir
            Dim listing As SFtpDir = Nothing
            Run(Sub()
                    If handle Is Nothing OrElse Not _dirs.ContainsKey(handle) Then Throw New ArgumentException("Unknown directory handle.")
                    listing = New SFtpDir()
                    For Each f As ISftpFile In _client.ListDirectory(_dirs(handle))
                        If f.Name = "." OrElse f.Name = ".." Then Continue For
                        Dim kind As String = If(f.IsRegularFile, "regular", If(f.IsDirectory, "directory", If(f.IsSymbolicLink, "symLink", "special")))
                        listing.Files.Add(New SFtpFile With {.Filename = f.Name, .FileType = kind, .Size32 = CInt(Math.Min(f.Length, Integer.MaxValue))})
                    Next
                End Sub)
            Return listing
        End Function

        ''' <summary>access: readOnly, writeOnly, readWrite. createDisposition: openExisting, createTruncate, createNew, openOrCreate, appendOrCreate.</summary>
        Public Function OpenFile(path As String, access As String, createDisposition As String) As String
            Dim handle As String = Nothing
            Run(Sub()
                    Dim fa As FileAccess = FileAccess.ReadWrite
                    Select Case LCase(access)
                        Case "readonly" : fa = FileAccess.Read
                        Case "writeonly" : fa = FileAccess.Write
                    End Select
                    Dim fm As FileMode = FileMode.Open
                    Select Case LCase(createDisposition)
                        Case "createtruncate" : fm = FileMode.Create
                        Case "createnew" : fm = FileMode.CreateNew
                        Case "openorcreate" : fm = FileMode.OpenOrCreate
                        Case "appendorcreate" : fm = FileMode.Append
                    End Select
                    Dim stream As Stream = _client.Open(path, fm, fa)
                    handle = NewHandle("file")
                    _files(handle) = stream
                End Sub)
            Return handle
        End Function

        Private Function FileStreamOf(handle As String) As Stream
            If handle Is Nothing OrElse Not _files.ContainsKey(handle) Then Throw New ArgumentException("Unknown file handle.")
            Return _files(handle)
        End Function

        Public Function DownloadFile(handle As String, toLocalPath As String) As Boolean
            Return Run(Sub()
                           Using local As FileStream = File.Create(toLocalPath)
                               FileStreamOf(handle).CopyTo(local)
                           End Using
                       End Sub)
        End Function

        Public Function UploadFile(handle As String, fromLocalPath As String) As Boolean
            Return Run(Sub()
                           Using local As FileStream = File.OpenRead(fromLocalPath)
                               local.CopyTo(FileStreamOf(handle))
                           End Using
                       End Sub)
        End Function

        Public Function CloseHandle(handle As String) As Boolean
            Return Run(Sub()
                           If handle IsNot Nothing AndAlso _files.ContainsKey(handle) Then
                               _files(handle).Dispose()
                               _files.Remove(handle)
                           ElseIf handle Is Nothing OrElse Not _dirs.Remove(handle) Then
                               Throw New ArgumentException("Unknown handle.")
                           End If
                       End Sub)
        End Function

        Public Function RemoveFile(path As String) As Boolean
            Return Run(Sub() _client.DeleteFile(path))
        End Function

        ''' <summary>Absolute form of originalPath (relative to the working directory), with composePath appended when given.</summary>
        Public Function RealPath(originalPath As String, composePath As String) As String
            Dim result As String = Nothing
            ' The path is built locally from the client's working directory, so symbolic links are
            ' not followed and the path need not exist. Chilkat's RealPath asks the server to
            ' resolve it.
            Run(Sub()
                    Dim p As String = If(originalPath, "")
                    If Not p.StartsWith("/") Then p = _client.WorkingDirectory.TrimEnd("/"c) & "/" & p
                    If Not String.IsNullOrEmpty(composePath) Then p = p.TrimEnd("/"c) & "/" & composePath
                    Dim parts As New List(Of String)
                    For Each s As String In p.Split("/"c)
                        If s = "" OrElse s = "." Then Continue For
                        If s = ".." Then
                            If parts.Count > 0 Then parts.RemoveAt(parts.Count - 1)
                        Else
                            parts.Add(s)
                        End If
                    Next
                    result = "/" & String.Join("/", parts)
                End Sub)
            Return result
        End Function

        Public Sub Disconnect()
            For Each s As Stream In _files.Values
                Try : s.Dispose() : Catch : End Try
            Next
            _files.Clear()
            _dirs.Clear()
            If _client IsNot Nothing Then
                Try : _client.Disconnect() : Catch : End Try
                _client.Dispose()
                _client = Nothing
            End If
        End Sub
    End Class

    Public Class SFtpDir
        Friend ReadOnly Files As New List(Of SFtpFile)
        Public ReadOnly Property NumFilesAndDirs As Integer
            Get
                Return Files.Count
            End Get
        End Property
        Public Function GetFileObject(index As Integer) As SFtpFile
            If index < 0 OrElse index >= Files.Count Then Return Nothing
            Return Files(index)
        End Function
    End Class

    Public Class SFtpFile
        Public Filename As String
        ''' <summary>"regular", "directory", "symLink" or "special".</summary>
        Public FileType As String
        Public Size32 As Integer
    End Class

    ''' <summary>FTP over FtpWebRequest: Connect succeeds when a directory listing of / can be read.</summary>
    Public Class Ftp2
        Public LastErrorText As String = ""
        Public LastMethodSuccess As Boolean
        Public Passive As Boolean = True
        Public Hostname As String = ""
        Public Username As String = ""
        Public Password As String = ""
        Public Port As Integer = 21
        ''' <summary>AuthTls and Ssl both turn on TLS; FtpWebRequest only does it by AUTH TLS after connecting.</summary>
        Public AuthTls As Boolean
        Public Ssl As Boolean

        Public Function UnlockComponent(code As String) As Boolean
            ' The code argument is ignored and the result comes from Unlock.Check alone, whereas
            ' Chilkat's UnlockComponent takes the code as its unlock key.
            LastMethodSuccess = Unlock.Check(LastErrorText)
            Return LastMethodSuccess
        End Function

        Public Function Connect() As Boolean
            Return Unlock.Run(Sub()
                                  Dim req As FtpWebRequest = CType(WebRequest.Create("ftp://" & Hostname & ":" & If(Port > 0, Port, 21) & "/"), FtpWebRequest)
                                  req.Method = WebRequestMethods.Ftp.ListDirectory
                                  req.Credentials = New NetworkCredential(Username, Password)
                                  req.UsePassive = Passive
                                  req.EnableSsl = Ssl OrElse AuthTls
                                  ' No session stays open: with KeepAlive False the connection
                                  ' closes after this one listing. Chilkat's Ftp2 keeps its
                                  ' logged-in control connection for later calls.
                                  req.KeepAlive = False
                                  req.GetResponse().Close()
                              End Sub, LastErrorText, LastMethodSuccess)
        End Function

        ''' <summary>
        ''' Does nothing and reports success, since Connect keeps no connection. Chilkat's
        ''' Disconnect closes the control connection.
        ''' </summary>
        Public Function Disconnect() As Boolean
            LastMethodSuccess = True
            Return True
        End Function
    End Class

End Namespace
