Imports System.IO
Imports Sage200onlineLib

''' <summary>
''' The program's shared state: settings, the accounts objects, the helper Tools and the small
''' routines every screen uses. Startup.Main fills the objects before main.Start runs.
''' </summary>
Module Globals
    Public Const FromEmail As String = "admin@vendor.example"
    Public Const SMTPServer As String = "localhost"

    Public Tools As New zzStuff
    Public settings As zSettings
    Public SystemSettings As SysSettings
    Public Status As StatusClass
    Public acc As SageLine50                              ' made by main.Start for "50" only
    Public sageOnLine As sage200online                    ' made by main.Start for "200STD" / "200EXT"
    Public xmlObj As XMLobjClass
    Public mappings As MappingsClass
    Public fieldMappingInfo As Dictionary(Of String, fieldMappingInfoClass)
    Public export As exportDataClass
    Public importFiles As zImportFiles
    Public registration As zRegistration
    Public registrationV2 As zRegistrationV2
    Public GardetiaServer As norvoTroServer
    Public OpenCloseSDKTimer As ZOpenCloseSDKTimer
    Public MainForm As frmMain
    Public windowManager As zWindowManager
    Public multiPost As zMultiPost
    Public templateStructure As zTemplateStructure
    Friend sheetSettings As sheetSettingsClass

    Public MainDir As String = ""
    Public LogDirectory As String = ""
    Public DBConnectionString As String = ""
    Public ApplicationName As String = ""
    Public ApplicationVersion As String = My.Application.Info.Version.ToString
    Public email_errors_id As String = ""
    Public LastErrorPosition As String = ""
    Public LastErrorPosition2 As String = ""
    Public DumpLogFile As String = ""
    Public runningOnDevMachine As Boolean = False
    Public ImportExportAlreadyRunning As Boolean = False
    Public SomethingNeedsImporting As Boolean = False
    Public StopExport As Boolean = False

    Public ReadOnly Property settingsRegNameOnServer As String
        Get
            Return settings.settingsRegNameOnServer
        End Get
    End Property

    ''' <summary>
    ''' Asks which accounts application to work with and keeps the answer in workingWith.txt,
    ''' which the start reads. Cancel keeps the current application, or ends the program when
    ''' there is none yet.
    ''' </summary>
    Public Function askForApplication() As String
        Dim answer As String
        Do
            answer = UCase(Trim(InputBox("Which accounts application will the XML API" & vbCrLf & "work with?" & vbCrLf &
                                         "50 = Sage 50" & vbCrLf & "200STD = Sage 200 Standard" & vbCrLf & "200EXT = Sage 200 Extra",
                                         "XML API", "50")))
            If answer = "" Then
                Select Case settings.AccountsAppID
                    Case "50", "200STD", "200EXT"
                        Return settings.AccountsAppID
                    Case Else
                        End
                End Select
            End If
        Loop Until answer = "50" Or answer = "200STD" Or answer = "200EXT"

        Tools.file.WriteTextToFile(MainDir + "\workingWith.txt", answer, True, True)
        Return answer
    End Function

    Public Function TopMsgBox(message As String, Optional style As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Return MsgBox(message, style Or MsgBoxStyle.SystemModal Or MsgBoxStyle.MsgBoxSetForeground, ApplicationName)
    End Function

    ''' <summary>
    ''' Records where this installation keeps its import folder and logs, under the user's
    ''' settings key, for programs that control it.
    ''' </summary>
    Public Sub WriteSettingsForControl()
        Dim key As String = "Software\" & settingsRegNameOnServer & "\Settings"
        With SystemSettings.Paths
            Tools.Registry.SaveLocalUser(key, "ProgDirectory", .ProgDirectory)
            Tools.Registry.SaveLocalUser(key, "MainDirectory", SystemSettings.GeneralSetting.XMLFilePath)
            Tools.Registry.SaveLocalUser(key, "LogDirectory", .LogDirectory)
        End With
    End Sub

    ''' <summary>
    ''' Keeps the position reached for error reports; a flag of "X" also writes it to the debug
    ''' log when debug mode is on.
    ''' </summary>
    Public Sub setLastPos(pos As String, flag As String)
        LastErrorPosition = pos
        If UCase(flag) = "X" AndAlso Not IsNothing(SystemSettings) AndAlso SystemSettings.GeneralSetting.DebugMode Then
            Tools.logs.debugPrintLine(pos)
        End If
    End Sub

    ''' <summary>
    ''' Downloads the files waiting on the import SFTP server into the IN folder and returns how
    ''' many came. On test the files stay on the server.
    ''' </summary>
    Public Function getSFTPFiles(onTest As Boolean) As Integer
        Dim sftp As New sftpClass
        Dim statusTxt As String = ""
        Dim fileCount As Long = 0
        Dim ok As Boolean
        With SystemSettings.ImportFromSFTP
            If .useSSH Then
                ok = sftp.SFTPDownloadAllFilesSSH(.HostName, .UserName, .Password, .folder, SystemSettings.GeneralSetting.XMLFilePath, .Port, statusTxt, fileCount, onTest)
            Else
                ok = sftp.SFTPDownloadAllFiles(.HostName, .UserName, .Password, .folder, SystemSettings.GeneralSetting.XMLFilePath, .Port, statusTxt, fileCount, onTest)
            End If
        End With
        If ok Then
            Status.LogAndRecordActivityMessage(statusTxt)
        Else
            Status.LogAndRecordErrorMessage("SFTP " & SystemSettings.ImportFromSFTP.HostName & ": " & statusTxt)
        End If
        ' As with mail, the files now in the IN folder are imported on a later tick.
        If fileCount > 0 And Not onTest And Not IsNothing(MainForm) Then MainForm.reactToChange("F")
        Return fileCount
    End Function

    ''' <summary>
    ''' Starts a program whose path may hold spaces. Returns its process id, or 0 when it could
    ''' not be started.
    ''' </summary>
    Public Function ExecuteProcessWithLongName(fileName As String, arguments As String, waitForExit As Boolean, hidden As Boolean) As Integer
        Try
            Dim info As New ProcessStartInfo(fileName, arguments)
            info.UseShellExecute = False
            If hidden Then info.WindowStyle = ProcessWindowStyle.Hidden : info.CreateNoWindow = True
            Dim p As Process = Process.Start(info)
            If IsNothing(p) Then Return 0
            If waitForExit Then p.WaitForExit()
            Return p.Id
        Catch ex As Exception
            Tools.logs.LogErrorMessage("ExecuteProcessWithLongName " & fileName & ": " & ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Called on every tick of the main form's timer: counts towards closing an idle company.
    ''' </summary>
    Public Sub Running()
        If Not IsNothing(OpenCloseSDKTimer) Then OpenCloseSDKTimer.tock()
    End Sub

End Module

''' <summary>
''' The entry point: makes the shared objects, then main.Start loads the settings and shows the main
''' form.
''' </summary>
Public Class Startup
    <STAThread()>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        settings = New zSettings
        Status = New StatusClass
        xmlObj = New XMLobjClass
        mappings = New MappingsClass
        fieldMappingInfo = New Dictionary(Of String, fieldMappingInfoClass)
        export = New exportDataClass
        importFiles = New zImportFiles
        registration = New zRegistration
        registrationV2 = New zRegistrationV2
        windowManager = New zWindowManager
        multiPost = New zMultiPost
        templateStructure = New zTemplateStructure
        sheetSettings = New sheetSettingsClass
        MainForm = New frmMain
        XMLapi.main.Start()
    End Sub
End Class
