' Keeps per-license settings and log files in step with a remote sync server.
' getFileDatesFromServer must run first: it fetches one date list and caches it in lastFileDates,
' and every later sync reads only that cache. sync compares the server's date for a file type with
' the local file's modified time and then uploads through UploadFile and SendToServer or downloads
' through GetAndWriteNewFile. FileType, fileName, LastDateOnServer, LicenseNo and progname are
' instance fields set just before each sync, so calls on one instance must not overlap.
Imports XMLapi.Globals


Public Class GardetiaSyncSettings
    ' The environment variable XMLAPI_SYNC_SERVER (e.g. http://127.0.0.1:8090, see stubs/SyncServer)
    ' points the sync at another server than the vendor's.
    Dim server As New Uri(If(Environment.GetEnvironmentVariable("XMLAPI_SYNC_SERVER"), "https://www.syncserver.example"))
    ''' <summary>
    ''' GetLeftPart(Authority) keeps scheme, host and port but drops any path, so the endpoint paths
    ''' are appended to the server root.
    ''' </summary>
    Dim url As String = server.GetLeftPart(UriPartial.Authority) & "/software/syncsettings"
    Dim hostname As String = server.Host
    Const TimeOut = 8
    Const SyncON = True
    ''' <summary>
    ''' Keyed by file type, so each type maps to one file; addToSyncList keeps the first filename
    ''' given for a type and ignores later ones.
    ''' </summary>
    Public SyncFileList As New Dictionary(Of String, String)
    Dim LicenseNo As Long = 0
    Dim FileType As String = ""
    Dim fileName As String = ""
    Dim LastDateOnServer As String = ""
    Dim progname As String = ""

    Dim SettupDir As String = ""
    Public Function getFileDatesFromServer(progname_ As String, LicenseNo_ As Long) As Boolean
        LicenseNo = LicenseNo_
        progname = progname_
        ' The reply is cached for GetLastDate, which treats the literal "TimeOut" as an
        ' unreachable server.
        lastFileDates = Tools.Internet.GetURL(url & "/ZServerRegSettingSync_GetSet.aspx?lic=" & LicenseNo & "&command=GetDates", TimeOut)
        Return False
    End Function

    Dim lastFileDates As String = ""

    'records type and Filename to sync to server on license sync
    Public Sub addToSyncList(FileType_ As String, Filename_ As String)
        If SyncFileList.ContainsKey(FileType_) = False Then SyncFileList.Add(FileType_, Filename_)
    End Sub
    Sub New(_SettupDir As String)
        SettupDir = _SettupDir
    End Sub

    Public Sub syncAllFilesInList()

        For Each kvp As KeyValuePair(Of String, String) In SyncFileList
            ' SendOnlyFlg is False, so each entry goes through the date comparison rather than a
            ' forced upload.
            sync(kvp.Key, kvp.Value, False)
        Next
    End Sub

    Private Sub sync(FileType_ As String, Filename_ As String, Optional SendOnlyFlg As Boolean = False)
        Dim debug As Boolean = False


        LastErrorPosition = "Sync " & Filename_
        Dim lastupdatedOn As Date = DateSerial(1900, 1, 1) 'default
        FileType = FileType_
        fileName = Filename_
        Try

            LastErrorPosition = "sync : Initialisation"
            'Check online version date vs date in the local file, same?=> exit
            If GetLastDate() = False Then Exit Sub ' Could not contact server

            If SendOnlyFlg = True Then ' force send regardless
                LastErrorPosition = "sync : SendToServer"
                SendToServer(fileName)
            Else


                ' Both sides are compared as strings, which works because formatDate gives
                ' fixed-width digits; a local stamp starting "20" is greater than "19000101", so a
                ' type unknown to the server is uploaded.
                If GetFileDate(fileName) <> LastDateOnServer Then
                    If GetFileDate(fileName) > LastDateOnServer Then
                        'newer than upload file to web 
                        LastErrorPosition = "sync : SendToServer"
                        SendToServer(fileName)

                    Else
                        ' Go from web and Replace with new version of file
                        LastErrorPosition = "sync : GetAndWriteNewFile"
                        GetAndWriteNewFile()

                    End If
                End If
            End If
        Catch ex As Exception
            ' Err.Description still holds the caught exception's message, so failures are logged
            ' and never reach the caller.
            Dim ErrMsg As String = "ErrorMessage: " & Err.Description
            Tools.logs.LogErrorMessage(ErrMsg)
        End Try


    End Sub
    Private Function GetLastDate() As Boolean
        Dim TempStr As String = ""
        LastDateOnServer = "19000101"

        If lastFileDates = "TimeOut" Then

            Return False
        End If

        ' Looks up the section named by FileType in the cached reply; an empty result means the
        ' server has nothing for this type.
        TempStr = Tools.Tags.HTMLGetSectionFromTag(FileType, lastFileDates, "", 0)
        If TempStr <> "" Then
            LastDateOnServer = TempStr

            Return True
        End If
        ' Not on server
        LastDateOnServer = "19000101"
        Return True

    End Function

    Public Sub SendDetailsOnlyIfChanged(FileType_ As String, Details As String, windTitle As String)

        Dim debug As Boolean = False

        FileType = FileType_
        ' For example, type "Errors" becomes SettupDir\Errors.txt.
        fileName = SettupDir & "\" & FileType & ".txt"
        Dim Content As String = ""
        ' read file.
        Tools.file.ReadFileToText(fileName, Content)
        ' Writing the new text updates the file's modified time, which makes the local copy newer,
        ' so the following sync uploads it.
        If Content <> Details Then
            Tools.file.WriteTextToFile(fileName, Details, -1, -1)
            sync(FileType_, fileName, False)
        End If
    End Sub


    Public Sub SendLastUpdateAndErrors(Optional OverideLogDirectory As String = "")

        Dim debug As Boolean = False

        ' Each log goes to its own type, so activity and errors are tracked under separate server
        ' dates.
        sendLastSectionOfIfChanged("Activity1.log", "Activity", OverideLogDirectory, 0)
        sendLastSectionOfIfChanged("Error1.log", "Errors", OverideLogDirectory, 0)

    End Sub

    'Reads a log file and sends the latest activity log or error to the server
    Public Sub sendLastSectionOfIfChanged(FileNameToRead As String, FileType_ As String, Optional OverideLogDirectory As String = "", Optional UploadIfChangedInLastXhours As Long = 0)
        Dim LogDirectoryFullPath As String = ""
        Dim FileContent As String = ""
        ' locate log file for error or notice
        'else from default
        If OverideLogDirectory <> "" Then
            LogDirectoryFullPath = (OverideLogDirectory & "\" & FileNameToRead)
        Else
            LogDirectoryFullPath = SettupDir & "\" & FileNameToRead
        End If

        'read log

        If My.Computer.FileSystem.FileExists(LogDirectoryFullPath) = True Then
            Dim FileStr As String = ""
            Tools.file.ReadFileToText(LogDirectoryFullPath, FileStr)
            ' Right counts characters, keeping the last 10240; a shorter file is sent whole.
            Dim sentDetails As String = Microsoft.VisualBasic.Right(FileStr, 10 * 1024) ' last 10KB of file
            SendDetailsOnlyIfChanged(FileType_, sentDetails, "Checking Settings")

        End If

    End Sub

    Private Sub SendDetails(FileType_ As String, Details As String, windTitle As String)


        FileType = FileType_
        ' Every call reuses the same Upload.txt, overwriting the previous details before syncing.
        fileName = SettupDir & "\Upload.txt"

        Tools.file.WriteTextToFile(fileName, Details, -1, -1)
        sync(FileType_, fileName, False)
    End Sub
    Private Function GetFileDate(FilenameToGet As String) As String
        Return formatDate(Tools.file.GetFileModifiedDateTime(FilenameToGet))
    End Function

    Private Sub SendToServer(uploadedFileName As String)

        ' After a successful upload the server is given the local file's timestamp, so the next
        ' comparison finds equal dates and transfers nothing.
        If UploadFile("<data><command>SETTING<command><licience>" & LicenseNo & "</licience><type>" & FileType & "</type></data>", uploadedFileName) Then
            Dim res As String = ""
            res = Tools.Internet.GetURL(url & "/ZServerRegSettingSync_GetSet.aspx?lic=" & LicenseNo & "&type=" & FileType & "&setdate=" & GetFileDate(fileName) & "&command=UpdateCONTENT&progname=" & progname, TimeOut)
        End If

    End Sub
    Private Sub GetAndWriteNewFile()
        Dim res As String = ""

        res = Tools.Internet.GetURL(url & "/ZServerRegSettingSync_GetSet.aspx?lic=" & LicenseNo & "&type=" & FileType & "&command=GETCONTENT", TimeOut)
        ' Content is written only when the reply is not "TimeOut"; the server date is then set to
        ' now, close to the new file's modified time.
        If res <> "TimeOut" Then
            Tools.file.WriteTextToFile(fileName, res, -1, -1)
            'write date to file 
            Dim NowDate As DateTime = Now
            res = Tools.Internet.GetURL(url & "/ZServerRegSettingSync_GetSet.aspx?lic=" & LicenseNo & "&type=" & FileType & "&setdate=" & formatDate(NowDate) & "&command=UPDATEDATE", TimeOut)
        End If


    End Sub
    Private Function formatDate(d As DateTime) As String
        ' Fixed-width, zero-padded, 24-hour fields make string order match time order.
        Return Format(d, "yyyyMMdd_HH_mm_ss")
    End Function



    Private Function UploadFile(command As String, FileNameUploaded As String) As Boolean
        LastErrorPosition = "sync : Needs RegServer.exe V2.1+ running to install uploader"
        Dim filepath As String = ""
        Dim DetailsToUpload As String = ""
        Tools.file.ReadFileToText(FileNameUploaded, DetailsToUpload)
        ' The content is copied to a per-license name, for example license 1234 gives
        ' upload_1234.txt in SettupDir.
        FileNameUploaded = "upload_" & LicenseNo & ".txt"

        filepath = SettupDir & "\" & FileNameUploaded
        Tools.file.WriteTextToFile(filepath, DetailsToUpload, -1, -1)

        Dim html As Chilkat.HttpRequest = New Chilkat.HttpRequest
        Dim http As Chilkat.Http = New Chilkat.Http
        ' If the component does not unlock, the upload is skipped and False is returned, so
        ' SendToServer sends no date update.
        Dim success As Boolean = http.UnlockComponent("CHILKAT_UNLOCK_CODE")

        If (success <> True) Then

            Tools.logs.LogErrorMessage("UploadFile http.UnlockComponent:" & http.LastErrorText)
            Return False
        End If
        html.Path = "/ZServerRegSettingSync_Upload.aspx"
        html.UseUpload()
        ' AddFileForUpload is given a bare file name, so the process-wide current directory is
        ' moved to SettupDir for it to resolve.
        System.IO.Directory.SetCurrentDirectory(SettupDir)

        html.AddFileForUpload("file1", FileNameUploaded)

        ' Host, port and TLS choice come from the server Uri, so the override variable redirects
        ' uploads as well as the GetURL calls.
        Dim resp As Chilkat.HttpResponse = http.SynchronousRequest(hostname, server.Port, server.Scheme = "https", html)
        If (resp Is Nothing) Then
            Tools.logs.LogErrorMessage("UploadFile http.SynchronousRequest:" & http.LastErrorText)

        Else
            ' Success is judged only by "Files Uploaded" appearing in the body, case-insensitive;
            ' otherwise the function ends without a Return and yields False.
            If InStr(resp.BodyStr, "Files Uploaded", CompareMethod.Text) = 0 Then
                Tools.logs.LogErrorMessage("UploadFile http.SynchronousRequest FAILED:" & resp.BodyStr)
            Else
                Return True
            End If

        End If
    End Function

End Class
