' Replacement for the vendor's settings-sync and ping server: a small HTTP server on loopback that keeps the synced files in a folder.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Answers, on http://127.0.0.1:port, what GardetiaSyncSettings and norvoTroServer.TockServer ask
''' when XMLAPI_SYNC_SERVER names it: ZServerRegSettingSync_GetSet.aspx?lic=..&amp;command= GetDates,
''' GETCONTENT, UpdateCONTENT (the last upload becomes the type's content) and UPDATEDATE; the
''' multipart POST to /ZServerRegSettingSync_Upload.aspx; and the ping /Software/TockServer.aspx.
''' In Folder: uploads/&lt;file&gt; as uploaded, &lt;lic&gt;/&lt;type&gt;.txt a type's content and
''' &lt;lic&gt;/&lt;type&gt;.date its date, tock.log one line per ping.
''' </summary>
Public Class SyncServer
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Port As Integer
    Private ReadOnly listener As New HttpListener

    ''' <summary>Starts answering at once; port 0 takes a free one.</summary>
    Public Sub New(folder_ As String, Optional port_ As Integer = 0)
        Folder = Path.GetFullPath(folder_)
        If port_ = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port_ = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Port = port_
        Directory.CreateDirectory(Path.Combine(Folder, "uploads"))
        listener.Prefixes.Add(Address & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public ReadOnly Property Address As String
        Get
            Return "http://127.0.0.1:" & Port
        End Get
    End Property

    Private Sub Answer(ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = listener.EndGetContext(ar)
            listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Return ' stopped
        End Try
        Dim reply As String
        Try
            reply = Respond(ctx.Request)
        Catch ex As Exception
            ctx.Response.StatusCode = 500
            reply = ex.Message
        End Try
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(reply)
        ctx.Response.ContentType = "text/plain; charset=utf-8"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Respond(req As HttpListenerRequest) As String
        Dim page As String = req.Url.AbsolutePath.ToLowerInvariant()
        If page.EndsWith("/zserverregsettingsync_upload.aspx") Then Return Upload(req)
        If page.EndsWith("/tockserver.aspx") Then
            File.AppendAllText(Path.Combine(Folder, "tock.log"), req.Url.Query & vbLf)
            Return "OK"
        End If
        If Not page.EndsWith("/zserverregsettingsync_getset.aspx") Then Return "Unknown page " & page

        Dim q = req.QueryString
        ' Only the last part of a name is taken, so lic and type stay inside the folder.
        Dim licFolder As String = Path.Combine(Folder, Path.GetFileName(q("lic") & ""))
        Dim stem As String = Path.Combine(licFolder, Path.GetFileName(q("type") & ""))
        Select Case UCase(q("command"))
            Case "GETDATES"
                ' One tag per type, the tag name being the type.
                Dim sb As New StringBuilder
                If Directory.Exists(licFolder) Then
                    For Each f As String In Directory.GetFiles(licFolder, "*.date")
                        Dim type As String = Path.GetFileNameWithoutExtension(f)
                        sb.Append("<" & type & ">" & File.ReadAllText(f) & "</" & type & ">")
                    Next
                End If
                Return sb.ToString
            Case "GETCONTENT"
                Return If(File.Exists(stem & ".txt"), File.ReadAllText(stem & ".txt"), "")
            Case "UPDATECONTENT"
                Directory.CreateDirectory(licFolder)
                File.Copy(Path.Combine(Folder, "uploads", "upload_" & Path.GetFileName(q("lic") & "") & ".txt"), stem & ".txt", True)
                File.WriteAllText(stem & ".date", q("setdate"))
                Return "OK"
            Case "UPDATEDATE"
                Directory.CreateDirectory(licFolder)
                File.WriteAllText(stem & ".date", q("setdate"))
                Return "OK"
        End Select
        Return "Unknown command " & q("command")
    End Function

    ''' <summary>Keeps each file of a multipart/form-data POST in uploads.</summary>
    Private Function Upload(req As HttpListenerRequest) As String
        Dim body() As Byte
        Using m As New MemoryStream
            req.InputStream.CopyTo(m)
            body = m.ToArray
        End Using
        ' Latin-1 keeps one character per byte, so the file's bytes come back unchanged.
        Dim latin As Encoding = Encoding.GetEncoding(28591)
        Dim boundary As String = "--" & Regex.Match(req.ContentType, "boundary=""?([^"";]+)").Groups(1).Value
        For Each part As String In latin.GetString(body).Split(New String() {boundary}, StringSplitOptions.None)
            Dim name As Match = Regex.Match(part, "filename=""?([^"";\r\n]+)")
            Dim headEnd As Integer = part.IndexOf(vbCrLf & vbCrLf)
            If name.Success And headEnd >= 0 Then
                Dim content As String = part.Substring(headEnd + 4)
                If content.EndsWith(vbCrLf) Then content = content.Substring(0, content.Length - 2)
                File.WriteAllBytes(Path.Combine(Folder, "uploads", Path.GetFileName(name.Groups(1).Value)), latin.GetBytes(content))
            End If
        Next
        Return "Files Uploaded"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class

Module Program
    ''' <summary>
    ''' SyncServer.exe [folder [port]]: answers on http://127.0.0.1:port (8090) from folder
    ''' (SyncData) until the process is ended.
    ''' </summary>
    Sub Main(args() As String)
        Dim server As New SyncServer(If(args.Length > 0, args(0), "SyncData"), If(args.Length > 1, CInt(args(1)), 8090))
        Console.WriteLine("Sync server on " & server.Address & ", files in " & server.Folder & ". Start the program with XMLAPI_SYNC_SERVER=" & server.Address)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
