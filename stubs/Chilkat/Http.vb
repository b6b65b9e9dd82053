' Stand-in replacement for the commercial mail/SFTP/HTTP component: hands the work on to MailKit/SSH.NET/the framework.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http

Namespace Chilkat

    ''' <summary>HTTP over the framework's HttpClient.</summary>
    Public Class Http
        Public LastErrorText As String = ""
        Public LastMethodSuccess As Boolean
        ''' <summary>Seconds to wait for the whole request.</summary>
        Public ReadTimeout As Integer = 100

        Public Function UnlockComponent(code As String) As Boolean
            LastMethodSuccess = Unlock.Check(LastErrorText)
            Return LastMethodSuccess
        End Function

        ''' <summary>
        ''' Sends req to http(s)://domain:port + req.Path: a multipart POST of the added files when
        ''' UseUpload was called, a GET otherwise. Any HTTP status gives a response; Nothing only when
        ''' no answer came (LastErrorText says why).
        ''' </summary>
        Public Function SynchronousRequest(domain As String, port As Integer, ssl As Boolean, req As HttpRequest) As HttpResponse
            Try
                Dim url As New UriBuilder(If(ssl, "https", "http"), domain, port, If(req.Path, "/"))
                Using client As New HttpClient()
                    client.Timeout = TimeSpan.FromSeconds(If(ReadTimeout > 0, ReadTimeout, 100))
                    Dim answer As HttpResponseMessage
                    If req.Upload Then
                        Using content As New MultipartFormDataContent()
                            For Each f As KeyValuePair(Of String, String) In req.Files
                                Dim part As New ByteArrayContent(File.ReadAllBytes(f.Value))
                                part.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/octet-stream")
                                ' Quoted names, as browsers send them.
                                part.Headers.ContentDisposition = New Headers.ContentDispositionHeaderValue("form-data") With {
                                    .Name = """" & f.Key & """", .FileName = """" & Path.GetFileName(f.Value) & """"}
                                content.Add(part)
                            Next
                            answer = client.PostAsync(url.Uri, content).GetAwaiter().GetResult()
                        End Using
                    Else
                        answer = client.GetAsync(url.Uri).GetAwaiter().GetResult()
                    End If
                    Dim resp As New HttpResponse With {
                        .StatusCode = CInt(answer.StatusCode),
                        .BodyStr = answer.Content.ReadAsStringAsync().GetAwaiter().GetResult()}
                    answer.Dispose()
                    LastErrorText = ""
                    LastMethodSuccess = True
                    Return resp
                End Using
            Catch ex As Exception
                LastErrorText = ex.Message
                If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message <> ex.Message Then LastErrorText &= " " & ex.InnerException.Message
                LastMethodSuccess = False
                Return Nothing
            End Try
        End Function
    End Class

    Public Class HttpRequest
        Public Path As String = "/"
        Friend Upload As Boolean
        Friend ReadOnly Files As New List(Of KeyValuePair(Of String, String))

        ''' <summary>Makes the request a multipart/form-data upload.</summary>
        Public Sub UseUpload()
            Upload = True
        End Sub

        ''' <summary>Adds a file under the form field name; a relative file name is taken from the current directory now.</summary>
        Public Function AddFileForUpload(name As String, fileName As String) As Boolean
            Dim full As String = System.IO.Path.GetFullPath(fileName)
            If Not File.Exists(full) Then Return False
            Files.Add(New KeyValuePair(Of String, String)(name, full))
            Return True
        End Function
    End Class

    Public Class HttpResponse
        Public StatusCode As Integer
        Public BodyStr As String = ""
    End Class

End Namespace
