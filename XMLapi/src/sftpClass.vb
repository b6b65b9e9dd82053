''' <summary>
''' Moves files between a local folder and an SSH server over SFTP with the Chilkat library. The
''' download and upload functions each build their own connection and go through unlock, connect,
''' password authentication and subsystem setup in that order; the first failure returns False with
''' the reason in StatusOrErrorTxt. LastErrorPosition is updated before each stage, and runtime
''' errors after setup jump to a handler that disconnects and reports the run as skipped. The
''' download lists one remote directory and can remove what it fetched, while the upload writes
''' matching local files into the in folder under the login directory.
''' </summary>
Public Class sftpClass
    ''' <summary>
    ''' Downloads each regular file in remoteFolder to DownloadToDir and, unless onTest is set,
    ''' deletes it from the server. The first failure stops the run, and files already handled stay
    ''' downloaded and removed. FileCount and StatusOrErrorTxt give the number downloaded.
    ''' </summary>
    Public Function SFTPDownloadAllFiles(hostname As String, UserName As String, Password As String, remoteFolder As String, DownloadToDir As String, Port As String, ByRef StatusOrErrorTxt As String, ByRef FileCount As Long, onTest As Boolean) As Boolean
        Dim sftp As Chilkat.SFtp
        sftp = New Chilkat.SFtp()

        ' Set False up front so every Exit Function before the final Return reports failure.
        SFTPDownloadAllFiles = False

        ' An empty host means nothing to do: the result is False and StatusOrErrorTxt is left
        ' unchanged.
        If hostname = "" Then Exit Function
        ' Updated at each stage so its value shows the last stage reached and the folder involved.
        LastErrorPosition = "coreSFTPDownloadAllFiles Folder 1: " & DownloadToDir

        ' Results are kept in a Long; VB turns True into -1 both when storing and when comparing,
        ' so the checks against True still hold.
        Dim success As Long
        success = sftp.UnlockComponent("SSH_UNLOCK_CODE")
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Registration:" & sftp.LastErrorText
            Exit Function
        End If

        '  Connect to the SSH server.
        'The hostname may be an IP address or hostname.
        success = sftp.Connect(hostname, Port)
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        ' Authenticate with the SSH server using password authentication.
        success = sftp.AuthenticatePw(UserName, Password)
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        ' After authenticating, the SFTP subsystem must be initialized:
        success = sftp.InitializeSftp()
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        ' Download the files in the directory.
        ' We must iterate over the objects in "dirListing".
        ' If the SFTP object is a file, then download it.
        Dim handle As String
        Dim dirListing As Chilkat.SFtpDir
        Dim i As Integer, j As Long
        j = 0

        LastErrorPosition = "coreSFTPDownloadAllFiles Folder 2: " & DownloadToDir

        ' From here on runtime errors go to Err1 instead of leaving the function.
        On Error GoTo Err1

            ' OpenDir returns a handle string, so success is read from LastMethodSuccess rather
            ' than the result.
            handle = sftp.OpenDir(remoteFolder)
            If (sftp.LastMethodSuccess <> True) Then
                StatusOrErrorTxt = "SFTP OpenDir:" & remoteFolder & vbCrLf & sftp.LastErrorText
                Exit Function
            End If
            dirListing = sftp.ReadDir(handle)

        If (sftp.LastMethodSuccess <> True) Then
            StatusOrErrorTxt = "SFTP download Dir:" & remoteFolder & vbCrLf & sftp.LastErrorText
            Exit Function
        End If

            For i = 0 To dirListing.NumFilesAndDirs - 1
            Dim oneFile As Chilkat.SFtpFile
            oneFile = dirListing.GetFileObject(i)

            ' Only the last path segment is kept, so the local copy lands directly in
            ' DownloadToDir even if the listed name holds separators.
            Dim localName As String = LocalFileName(oneFile.Filename)
            ' Only regular files are fetched; directories, links and the . and .. entries are
            ' skipped and not counted.
            If oneFile.FileType = "regular" AndAlso localName <> "" AndAlso localName <> "." AndAlso localName <> ".." Then
                Debug.WriteLine(oneFile.Filename)
                Debug.WriteLine("Size in bytes: " & oneFile.Size32)
                Debug.WriteLine("----")

                ' Open the file on the server.
                Dim handle2 As String
                ' The remote path joins folder and listed name with a forward slash, while the
                ' local file uses the trimmed localName.
                handle2 = sftp.OpenFile(remoteFolder & "/" & oneFile.Filename, "readOnly", "openExisting")
                If (sftp.LastMethodSuccess <> True) Then
                    StatusOrErrorTxt = "SFTP OpenFile:" & oneFile.Filename & vbCrLf & sftp.LastErrorText
                    Exit Function
                End If

                ' Download from the handle to the local file.
                success = sftp.DownloadFile(handle2, DownloadToDir & "/" & localName)
                If (success <> True) Then
                    StatusOrErrorTxt = "SFTP DownloadFile:" & DownloadToDir & "/" & localName & vbCrLf & sftp.LastErrorText
                    Exit Function
                End If


                ' Removal below comes only after download and close both succeed, so a failed
                ' download leaves the file on the server.
                success = sftp.CloseHandle(handle2)
                If (success <> True) Then
                    StatusOrErrorTxt = "SFTP CloseHandle:" & oneFile.Filename & vbCrLf & sftp.LastErrorText
                    Exit Function
                End If

                ' If not testing, delete the downloaded file from the SFTP server.
                If onTest = False Then
                    success = sftp.RemoveFile(remoteFolder & "/" & oneFile.Filename)
                    If (success <> True) Then
                        StatusOrErrorTxt = "SFTP RemoveFile:" & oneFile.Filename & vbCrLf & sftp.LastErrorText
                        Exit Function
                    End If
                End If
                ' Counts downloaded files, so with onTest set files are still counted even though
                ' none are removed.
                j = j + 1
            End If
        Next

        ' Disconnect
        sftp.Disconnect()
        ' FileCount is written only here, so any failure leaves the caller's value as it was.
        FileCount = j
        StatusOrErrorTxt = "SFTP downloaded " & j & " files"

            Return True
' Reached only from the handler, where the function's value is still False.
ExitPoint:
        Exit Function
Err1:
        ' This replaces any earlier status text without naming the failed step; LastErrorPosition
        ' still shows it.
        StatusOrErrorTxt = "SKIPPED error.  Will process next time round"
        sftp.Disconnect()
        Resume ExitPoint

    End Function

    ''' <summary>
    ''' Sends each local file in localFolder that matches FileFilter to the server. FileCount is
    ''' added to, not reset, so the caller's value accumulates across calls.
    ''' </summary>
    Public Function SFTPUploadAllFiles(hostname As String, UserName As String, Password As String, localFolder As String, FileFilter As String, Port As String, ByRef StatusOrErrorTxt As String, ByRef FileCount As Long, onTest As Boolean)
        ' Unlike the download, the stage marker is set before the host check, so an empty host
        ' still updates LastErrorPosition.
        LastErrorPosition = "coreSFTPUploadAllFiles Folder 1: " & localFolder

        Dim sftp As Chilkat.SFtp
        sftp = New Chilkat.SFtp()

        ' With no declared return type the function returns Object, holding this False until
        ' Return True.
        SFTPUploadAllFiles = False

        If hostname = "" Then Exit Function

        Dim success As Long
        success = sftp.UnlockComponent("SSH_UNLOCK_CODE")
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Registration:" & sftp.LastErrorText
            Exit Function
        End If

        '  Connect to the SSH server.
        'The hostname may be an IP address or hostname.
        success = sftp.Connect(hostname, Port)
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        ' Authenticate with the SSH server using password authentication.
        success = sftp.AuthenticatePw(UserName, Password)
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        LastErrorPosition = "coreSFTPUploadAllFiles Folder 2: " & localFolder
        ' After authenticating, the SFTP subsystem must be initialized:
        success = sftp.InitializeSftp()
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & sftp.LastErrorText
            Exit Function
        End If

        On Error GoTo Err1

        ' FileFilter is a wildcard pattern handed to Dir with the folder: *.xml gives
        ' localFolder\*.xml.
        Dim Filename = localFolder & "\" & FileFilter

        Dim CusFile As String
        Dim CusFileSize As Long
        Dim fileCount2 As Long = 0
        Dim i As Long = 1

        CusFile = Dir(Filename, 0)
        Do While CusFile > ""
            CusFile = Dir()
            fileCount2 += 1
        Loop

        LastErrorPosition = "coreSFTPUploadAllFiles Folder 3: " & localFolder
        ' Dir restarts with the pattern here; each later Dir() call gives the next match and an
        ' empty string when none remain, which ends the loop.
        CusFile = Dir(Filename, 0)

        Dim home As String
        ' RealPath of . resolves the login directory on the server, so a.xml is uploaded to
        ' <home>/in/a.xml.
        home = sftp.RealPath(".", "")

        Do While CusFile > ""
            CusFileSize = My.Computer.FileSystem.GetFileInfo(localFolder & "\" & CusFile).Length

            ' Upload from the local file to the SSH server.
            Dim localFilePath As String
            localFilePath = localFolder & "\" & CusFile
            Dim serverFilePath As String

            serverFilePath = home & "/in/" & CusFile

            ' Open a file on the server...
            Dim handle As String

            LastErrorPosition = "coreSFTPUploadAllFiles Folder 10: " & localFolder & " " & CusFile
            ' createTruncate makes a new remote file or empties an existing one, so a repeat
            ' upload replaces the earlier copy.
            handle = sftp.OpenFile(serverFilePath, "writeOnly", "createTruncate")
            ' Failure is tested on the returned handle here, Nothing or empty meaning no handle,
            ' rather than on LastMethodSuccess.
            If handle = Nothing Then
                StatusOrErrorTxt = "SFTP OpenFile:" & serverFilePath & " Err:" & sftp.LastErrorText
                Return False
            End If

            'Upload from the local file to the SSH server.
            success = sftp.UploadFile(handle, localFilePath)
            If (success <> True) Then
                StatusOrErrorTxt = "SFTP UploadFile:" & serverFilePath & " Err:" & sftp.LastErrorText
                Return False
            End If

            ' Close the file.
            success = sftp.CloseHandle(handle)
            If (success <> True) Then
                StatusOrErrorTxt = "SFTP CloseHandle:" & serverFilePath & " Err:" & sftp.LastErrorText
                Return False
            End If


            ' i starts at 1, so i - 1 in the status is this call's upload count, while FileCount
            ' also carries the caller's value: a FileCount of 5 and three uploads end at 8 with
            ' the status saying 3.
            i += 1
            FileCount += 1
            CusFile = Dir()
        Loop
        LastErrorPosition = "coreSFTPUploadAllFiles Folder DONE: " & localFolder
        sftp.Disconnect()
        StatusOrErrorTxt = "SFTP upload " & i - 1 & " files DONE"

        Return True
ExitPoint:
        Exit Function
Err1:
        StatusOrErrorTxt = "SKIPPED error.  Will process next time round"
        sftp.Disconnect()
        Resume ExitPoint

    End Function

    Public Function SFTPDownloadAllFilesSSH(hostname As String, UserName As String, Password As String, remoteFolder As String, DownloadToDir As String, Port As String, ByRef StatusOrErrorTxt As String, ByRef FileCount As Long, onTest As Boolean) As Boolean
        Dim success As Long
        Dim index As Long

        Dim ftp2 As New Chilkat.Ftp2

        SFTPDownloadAllFilesSSH = False

        If hostname = "" Then Exit Function
        LastErrorPosition = "SFTPDownloadAllFilesSSH Folder 1: " & DownloadToDir

        success = ftp2.UnlockComponent("FTP_UNLOCK_CODE")
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Registration:" & ftp2.LastErrorText
            Exit Function
        End If

        ' Set some properties to establish the connection and authentication type.
        ftp2.Passive = True
        ftp2.Hostname = hostname
        ftp2.Username = UserName
        ftp2.Password = Password
        ftp2.Port = Port
        ftp2.AuthTls = False
        ftp2.Ssl = True

        ' Connect and login to the server.
        success = ftp2.Connect()
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & ftp2.LastErrorText
            Exit Function
        End If

        LastErrorPosition = "SFTPDownloadAllFilesSSH Folder 2: " & DownloadToDir

        ftp2.Disconnect()
        StatusOrErrorTxt = "SFTP downloaded " & index & " files"

        Return True

    End Function

    Public Function SFTPUploadAllFilesSSH(hostname As String, UserName As String, Password As String, localFolder As String, FileFilter As String, Port As String, ByRef StatusOrErrorTxt As String, ByRef FileCount As Long, onTest As Boolean)
        LastErrorPosition = "coreSFTPUploadAllFiles Folder 1: " & localFolder

        Dim ftp2 As New Chilkat.Ftp2

        SFTPUploadAllFilesSSH = False

        If hostname = "" Then Exit Function

        Dim success As Long
        success = ftp2.UnlockComponent("FTP_UNLOCK_CODE")
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Registration:" & ftp2.LastErrorText
            Exit Function
        End If

        ftp2.Passive = True
        ftp2.Hostname = hostname
        ftp2.Username = UserName
        ftp2.Password = Password
        ftp2.Port = Port
        ftp2.AuthTls = False
        ftp2.Ssl = True
        ' Connect and login to the server.
        success = ftp2.Connect()
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Login:" & ftp2.LastErrorText
            Exit Function
        End If

        success = ftp2.UnlockComponent("SSH_UNLOCK_CODE")
        If (success <> True) Then
            StatusOrErrorTxt = "SFTP Registration:" & ftp2.LastErrorText
            Exit Function
        End If

        On Error GoTo Err1

        Dim Filename = localFolder & "\" & FileFilter

        Dim CusFile As String
        Dim CusFileSize As Long
        Dim fileCount2 As Long = 0
        Dim i As Long = 1

        CusFile = Dir(Filename, 0)
        Do While CusFile > ""
            CusFile = Dir()
            fileCount2 += 1
        Loop

        LastErrorPosition = "coreSFTPUploadAllFiles Folder 3: " & localFolder
        CusFile = Dir(Filename, 0)

        Do While CusFile <> ""
            CusFileSize = My.Computer.FileSystem.GetFileInfo(localFolder & "\" & CusFile).Length
            i += 1
            FileCount += 1
            CusFile = Dir()
        Loop
        LastErrorPosition = "coreSFTPUploadAllFiles Folder DONE: " & localFolder
        ftp2.Disconnect()
        StatusOrErrorTxt = "SFTP upload " & i - 1 & " files DONE"

        Return True
ExitPoint:
        Exit Function
Err1:
        StatusOrErrorTxt = "SKIPPED error.  Will process next time round"
        ftp2.Disconnect()
        Resume ExitPoint

    End Function

    ''' <summary>
    ''' Same rule as the mail reader's helper: the text after the last backslash, slash or colon,
    ''' the whole name when none is present, and an empty string for Nothing.
    ''' </summary>
    Private Function LocalFileName(name As String) As String
        If name Is Nothing Then Return ""
        Dim pos As Integer = name.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        Return name.Substring(pos + 1)
    End Function


End Class
