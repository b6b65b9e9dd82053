' Runs the main window of a tool that imports XML files from a folder, mailbox or SFTP host into
' an accounts application and exports data on a schedule. Work is requested by appending
' one-character codes to reactToChangeList through reactToChange. TimerReact_Tick drains that
' string under TimerReactLock and runs each requested job in a fixed order. Timer1 fires every 30
' seconds and queues mail, SFTP and hourly export codes, and uploads log sections once per hour.
' Timer2 fires once and runs initialise. Until initialise clears
' dontProcesAnythingCauseNotStarted, queued codes are kept but not acted on.
Imports XMLapi.Globals
Imports Sage200onlineLib

Partial Public Class frmMain

    ''' <summary>
    ''' Hour of the last hourly log upload. The value 0 means no hour has been recorded yet, so the
    ''' first Timer1 tick records the hour without uploading.
    ''' </summary>
    Dim LastHour As Long
    ''' <summary>
    ''' Hour in which Timer1 last checked the export schedule, so each hour's export codes are
    ''' queued at most once. MenuItem23 also sets it.
    ''' </summary>
    Dim lastHourExportRan As Long
    ''' <summary>
    ''' Counts Timer1 ticks since the last mail poll. A poll is queued only once the count exceeds
    ''' bymail_do_every_x_mins, which takes N+2 ticks. For example, N=2 counts 0,1,2,3 and then
    ''' queues on the fourth tick, about 2 minutes at 30 s per tick.
    ''' </summary>
    Dim IMAPItick As Long = 0
    ''' <summary>
    ''' Same scheme as IMAPItick, but against ImportFromSFTP.do_every_x_mins, and it queues "T".
    ''' </summary>
    Dim sftpTick As Long = 0
    Dim LastHourList As String = ""
    ''' <summary>
    ''' Pending job codes, kept in arrival order and possibly duplicated. TimerReact_Tick tests each
    ''' code with Contains, so "FFA" runs the F step once and the A step once.
    ''' </summary>
    Dim reactToChangeList As String = ""
    ''' <summary>
    ''' Guards reactToChangeList so a code appended while TimerReact_Tick copies and clears the
    ''' string lands either in this batch or the next one, and is not lost.
    ''' </summary>
    Dim TimerReactLock = New Object
    Dim WithEvents elapTimer As New Timers.Timer
    ''' <summary>
    ''' Stays True until initialise reaches its last step. While it is True, TimerReact_Tick leaves
    ''' the queue untouched, so codes queued early run after startup.
    ''' </summary>
    Dim dontProcesAnythingCauseNotStarted As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Only queues a code and starts no work itself. The caller gets no result, and the job runs on
    ''' a later TimerReact tick.
    ''' </summary>
    Sub reactToChange(ByVal TypeString As String)
        SyncLock TimerReactLock
            reactToChangeList += TypeString
        End SyncLock

    End Sub

    ''' <summary>
    ''' Dispatches the drained codes in the fixed order S, I, M, T, F, A, 1, 2, whatever order they
    ''' were queued in. Settings are therefore reloaded before any import or export in the same
    ''' batch uses them.
    ''' </summary>
    Private Sub TimerReact_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerReact.Tick
        If dontProcesAnythingCauseNotStarted Then
            Exit Sub
        End If
        Dim S = ""
        ' Copying and clearing under the lock means codes queued by the steps below, such as
        ' getMail queuing F, are handled on the next tick.
        SyncLock TimerReactLock
            S = reactToChangeList
            reactToChangeList = ""
            elapTimer.Stop()
        End SyncLock

        If S = "" Then
            Exit Sub
        End If

        If S.Contains("S") Then
            ReadSettingsAgain()
            LogToStatus("System Settings changed", -1)
        End If

        ' Unlike F, this path ignores autoImportCheckBox and ImportExportAlreadyRunning, and only
        ' the inhibit flag file stops it.
        If S.Contains("I") Then
            If IseGatewayXMLImportInhibited() Then
                Status.LogAndRecordActivityMessage("Inhibited by flag file")
            Else
                Status.LogAndRecordActivityMessage("Inhibited by flag deleted ACTIVE")
                ImportAllFilesInDirectory(False)
            End If
        End If

        If S.Contains("M") Then
            ' An empty server name skips the poll, and the code is still consumed.
            If SystemSettings.ImportFromMail.bymail_incoming_server <> "" Then
                Tools.timer.start()  'this timer is to count time between timer ticks.
                getMail()
            End If
        End If

        If S.Contains("T") Then
            If SystemSettings.ImportFromSFTP.HostName <> "" Then
                Tools.timer.start()
                getSFTPFiles(False)
            End If
        End If

        If S.Contains("F") Then
            ' F needs all three conditions: the tool is outside the shut-down hours, auto import
            ' is ticked, and no inhibit flag file exists. If any one fails, the code is dropped.
            If ((Not isShutDown()) And autoImportCheckBox.Checked) And (Not IseGatewayXMLImportInhibited()) Then
                If Not ImportExportAlreadyRunning Then
                    ImportAllFilesInDirectory(False)
                Else
                    ' While another import or export runs, F is queued again so it retries on the
                    ' next tick instead of being lost.
                    reactToChange("F")
                End If
            End If
        End If

        If S.Contains("A") Then
            If Not ImportExportAlreadyRunning Then
                ImportAllFilesInDirectory(True)
            End If
        End If

        If S.Contains("1") Then
            export.exportDataForHour(1, settings.AccountsAppID)
        End If

        If S.Contains("2") Then
            export.exportDataForHour(2, settings.AccountsAppID)
        End If

    End Sub

    Private Sub elapTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles elapTimer.Elapsed
    End Sub

    ''' <summary>
    ''' Queues mail and SFTP fetches only when their polling intervals are non-zero, then queues the
    ''' manual import. All of them run on the next TimerReact tick, in dispatch order, so fetched
    ''' files exist before A imports the folder.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LogToStatus("Manual import", 0)

        If ImportExportAlreadyRunning = False Then
            If (SystemSettings.ImportFromMail.bymail_do_every_x_mins <> 0) Then
                reactToChange("M")
            End If
            If (SystemSettings.ImportFromSFTP.do_every_x_mins <> 0) Then
                reactToChange("T")
            End If

            reactToChange("A")
        Else
            Status.LogAndRecordActivityMessage("Somthing is already running")
        End If
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' End follows the toolkit close and stops the process at once, including any timer that is
        ' still enabled.
        OpenCloseSDKTimer.CloseToolkit()
        End
    End Sub

    ''' <summary>
    ''' Fills the status fields and starts both timers. Timer2's first tick performs the startup, so
    ''' the form can appear before the slow work begins.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        INpReg.Text = Globals.ApplicationVersion
        InpVersion.Text = " IN:" & SystemSettings.GeneralSetting.XMLFilePath


        Me.Text = "XML API for " & settings.AccountsName & " V" & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString(), ".")

        ButtonStopExport.Left = Button1.Left

        Timer1.Enabled = True
        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Starts the program, called once from Timer2. Every step must succeed before the flag at the
    ''' end is cleared, because any exception is logged and leaves the queue unprocessed.
    ''' </summary>
    Sub initialise()

        Try

            ' Lets the form finish painting before the slow company lookup and sync calls below.
            Application.DoEvents()


            OpenCloseSDKTimer = New ZOpenCloseSDKTimer(Me)

            Status.LogAndRecordActivityMessage("Getting " & settings.AccountsName & " company list...")

            Dim company = ""
            ' The two 200 variants differ only in the final Boolean passed to
            ' sageOnLine.initialise. An AccountsAppID matching none of the cases leaves company
            ' empty.
            Select Case settings.AccountsAppID
                Case "200STD"
                    sageOnLine.initialise(ApplicationName, SystemSettings.Paths.cacheDirectory, SystemSettings.GeneralSetting.cacheXmins, False)
                    company = sageOnLine.GetCompanyCommaListToDisplay()

                Case "200EXT"
                    sageOnLine.initialise(ApplicationName, SystemSettings.Paths.cacheDirectory, SystemSettings.GeneralSetting.cacheXmins, True)
                    company = sageOnLine.GetCompanyCommaListToDisplay()

                Case "50"
                    company = acc.GetCompanyCommaListToDisplay()

            End Select

            ' Without a company code nothing can be imported. The settings dialog opens modally,
            ' and End then quits so the new settings are read on the next start.
            If SystemSettings.GeneralSetting.CompanyCode = "" Then
                showSettings(True)
                MsgBox("Program will now need to start again.     Run 'WelneNex XML API' from windows start menu.", MsgBoxStyle.Information, ApplicationName)
                End
            End If

            Dim companiesList = "Companies (on clipboard) are:" & company
            putOnClipbaord(companiesList)
            autoImportCheckBox.Visible = True
            ' Automatic import starts only when LeaveImportedFiles is off. With both options on,
            ' only the message is logged.
            If SystemSettings.GeneralSetting.ImportAutomatically And SystemSettings.GeneralSetting.LeaveImportedFiles Then
                Status.LogAndRecordActivityMessage("Leave files in place is on, so will not AUTO import.")
            End If

            If SystemSettings.GeneralSetting.ImportAutomatically And SystemSettings.GeneralSetting.LeaveImportedFiles = False Then
                autoImportCheckBox.Checked = True
                reactToChange("F")
                Button1.Visible = True
            Else
                Button1.Visible = True
            End If

            Label1.Text = "between " & SystemSettings.GeneralSetting.close_between_hour_start & " and " & SystemSettings.GeneralSetting.close_between_hour_end
            Label1.Visible = True

            Status.LogAndRecordActivityMessage("Loading Registration")
            ' An unregistered copy terminates here, and nothing is logged by this method.
            If registration.IsRegistered Then
            Else
                End
            End If

            ' The licence client that the check above loaded is kept.
            If IsNothing(GardetiaServer) Then GardetiaServer = New norvoTroServer(settings.settingsRegName, MainDir)

            GardetiaServer.Tock_email_company_id = registration.getLicenseID()
            GardetiaServer.Tock_email_product_id = settings.settingsRegName
            ' LicenseNo takes the same value as Tock_email_company_id, and later sync calls key on
            ' it.
            GardetiaServer.LicenseNo = GardetiaServer.Tock_email_company_id

            INpReg.Text = registration.getLicenseSummary() & "     " & Globals.ApplicationVersion
            Status.LogAndRecordActivityMessage("License:" & registration.getLicenseID2() & " " & registration.getLicenseSummary & " " & Globals.ApplicationVersion)
            ' The export output path is shown only when GardetiaServer.Flag1 is set.
            If GardetiaServer.Flag1 Then
                InpVersion2.Text = "OUT:" & export.settings.general.CSVFilePath
            Else
                InpVersion2.Text = ""

            End If

            Status.LogAndRecordActivityMessage("Sync Settings")
            ' Queues the three per-application settings files under fixed keys and syncs them in
            ' one call. The mappings path is also given to mappings so it reads the same file that
            ' is synced.
            Dim sn As New GardetiaSyncSettings(SystemSettings.Paths.ProgDirectory)

            sn.getFileDatesFromServer(GardetiaServer.ProgramName, GardetiaServer.LicenseNo)


            Dim fileName = SystemSettings.Paths.Settings & "\" & settings.AccountsAppID & "_XML_API_Settings.xml"
            sn.addToSyncList("A1XMLSETTINGS", fileName)

            fileName = SystemSettings.Paths.Settings & "\" & settings.AccountsAppID & "_XML_API_mappings.xml"
            sn.addToSyncList("A2XMLMAPPINGS", fileName)
            mappings.setFilename(fileName)

            fileName = SystemSettings.Paths.Settings & "\" & settings.AccountsAppID & "_XML_API_SettingsPro.xml"
            sn.addToSyncList("A3XMLSETTINGSPRO", fileName)

            sn.syncAllFilesInList()


            ' Sent with SendDetailsOnlyIfChanged, so a restart with unchanged details sends
            ' nothing.
            Dim details$ = "Application Version:" & My.Application.Info.Version.ToString & vbCrLf
            details += "Reg:" & GardetiaServer.SummaryOfRegistration & vbCrLf
            details += "Program Directory:" & SystemSettings.Paths.ProgDirectory & vbCrLf
            details += "Computer Name:" & My.Computer.Name & vbCrLf
            details += "Company List:" & company & vbCrLf


            sn.SendDetailsOnlyIfChanged("DETAILS", details, "Checking Settings")


            Status.LogAndRecordActivityMessage("Sync Logs")

            sn.SendLastUpdateAndErrors(LogDirectory)


            sn.sendLastSectionOfIfChanged("Warning1.log", "Warning", LogDirectory, 0)

            ' Joins the licence number and company name with a colon.
            email_errors_id = GardetiaServer.LicenseNo & ":" & GardetiaServer.CompanyName

            Status.LogAndRecordActivityMessage(registration.getLicenseSummary)

            If registration.IsOnTrial Then
                Status.LogAndRecordActivityMessage("To Buy License 'Import Settings' >> [View Your Accounts and Billing] button")
            End If

            Running()

            ' Cleared last, so an exception in any earlier step leaves TimerReact_Tick returning
            ' early for the rest of the run.
            dontProcesAnythingCauseNotStarted = False

        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Startup did not complete, so nothing will be imported or exported until the program is started again: " & ex.Message)
        End Try
    End Sub

    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Status.LogAndRecordActivityMessage("Closed")

    End Sub

    ''' <summary>
    ''' Button3 copies the label text that this handler fills from the selected list entry.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Label4.Text = ListBox1.SelectedItem
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        OpenLogFile("Activity logs", "Activity")
    End Sub

    ''' <summary>
    ''' Opens nothing at all unless the 1.log file exists. Returns no value.
    ''' </summary>
    Function OpenLogFile(ByVal Name As String, ByVal LogFileName As String, Optional ByVal SilentOpen As Integer = 0)
        Dim FName = LogDirectory & "\" & LogFileName & "1.log"
        If System.IO.File.Exists(FName) Then
            Dim warningText$ = "This operation will open the " & Name & " files.  " & _
                    "You will find the most recent entry at the bottom of the " & LogFileName & "1.log file.  "
            If Not SilentOpen Then
                MsgBox(warningText, MsgBoxStyle.Information, "eGatewayXML")
            End If

            ' The older files open first and 1.log opens last, so the file with the newest entries
            ' ends up on top. Each path goes quoted, so spaces and backslashes reach Notepad as they
            ' are where the argument line is read as a shell reads it (Mono).
            FName = LogDirectory & "\" & LogFileName & "3.log"
            ' The 3 and 2 files are optional. 1.log needs no check because the outer If already
            ' proved it exists.
            If System.IO.File.Exists(FName) Then
                System.Diagnostics.Process.Start("notepad.exe", """" & FName & """")
            End If
            FName = LogDirectory & "\" & LogFileName & "2.log"
            If System.IO.File.Exists(FName) Then
                System.Diagnostics.Process.Start("notepad.exe", """" & FName & """")
            End If
            FName = LogDirectory & "\" & LogFileName & "1.log"

            System.Diagnostics.Process.Start("notepad.exe", """" & FName & """")
        End If
    End Function
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        OpenLogFile("Error logs", "Error")
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        OpenLogFile("Warning logs", "Warning")
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the dialog closes, which initialise relies on before it exits.
    ''' Otherwise the form opens modelessly and this returns immediately. The function returns its
    ''' default False.
    ''' </summary>
    Function showSettings(ByVal onStartUp As Boolean) As Boolean
        Dim frmSettingsI = New frmSettings
        frmSettingsI.onStartUp = onStartUp
        If onStartUp Then
            frmSettingsI.ShowDialog()
        Else
            frmSettingsI.Show()
        End If
    End Function

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        showSettings(False)
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        ' Each KillLogs call removes the 1, 2 and 3 files for that log prefix.
        If MsgBox("Are you sure you want to delete Logs?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Clear Logs") = MsgBoxResult.Yes Then
            KillLogs(LogDirectory & "\Error")
            KillLogs(LogDirectory & "\Warning")
            KillLogs(LogDirectory & "\Activity")
            MsgBox("Finsihed!")
        End If
    End Sub
    Function KillLogs(ByVal path)
        ' A file that cannot be deleted is skipped, and the remaining deletes still run.
        On Error Resume Next
        Dim sPath = path & "1.log"
        If System.IO.File.Exists(sPath) Then System.IO.File.Delete(sPath)

        sPath = path & "2.log"
        If System.IO.File.Exists(sPath) Then System.IO.File.Delete(sPath)

        sPath = path & "3.log"
        If System.IO.File.Exists(sPath) Then System.IO.File.Delete(sPath)

    End Function


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ListBox1.Items.Clear()

    End Sub

    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        ' Opens the same mappings file name that initialise registers for sync.
        System.Diagnostics.Process.Start("notepad.exe", """" & SystemSettings.Paths.Settings & "\" & settings.AccountsAppID & "_XML_API_mappings.xml""")

    End Sub

    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        Dim frmSettingsExportI = New frmSettingsExport
        frmSettingsExportI.Show()
    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        Tools.file.OpenDocument("http://www.vendor-docs.example/XMLUserGuideforSage50")
    End Sub

    Sub getMail()
        Dim imp As New IMAPIclass

        imp.setSettings(SystemSettings.ImportFromMail.bymail_incoming_server, SystemSettings.ImportFromMail.bymail_folder, SystemSettings.ImportFromMail.bymail_username, SystemSettings.ImportFromMail.bymail_password, SystemSettings.ImportFromMail.bymail_incoming_port)
        Dim NumberOFFiles As Long = 0
        ' NumberOFFiles is read after readMail. The messages are saved into the XML import folder.
        imp.readMail(SystemSettings.ImportFromMail.bymail_subject_prefix, SystemSettings.GeneralSetting.XMLFilePath, SystemSettings.ImportFromMail.bymail_delete_message, NumberOFFiles)

        ' Downloaded files are imported through the F path on a later tick, with its auto-import
        ' and shut-down checks.
        If NumberOFFiles > 0 Then
            reactToChange("F")
        End If
        imp = Nothing
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Any failing statement is skipped, so an error in one check does not stop the rest of the
        ' tick.
        On Error Resume Next
        ' Forces a 30-second tick whatever the designer interval is. The per-minute settings count
        ' these ticks.
        If Timer1.Interval <> 30000 Then Timer1.Interval = 30000
        ' While busy, only Running() is called, so the polling counters and hour checks pause
        ' until the work finishes.
        If ImportExportAlreadyRunning Then
            Running()
            Exit Sub
        End If

        Running()
        Dim ShutDown As Boolean = isShutDown()

        If (SystemSettings.ImportFromMail.bymail_do_every_x_mins <> 0) And Not ShutDown Then
            If IMAPItick > SystemSettings.ImportFromMail.bymail_do_every_x_mins Then
                IMAPItick = 0
                reactToChange("M")
            Else
                IMAPItick += 1
            End If
        End If
        If (SystemSettings.ImportFromSFTP.do_every_x_mins <> 0) And Not ShutDown Then
            If sftpTick > SystemSettings.ImportFromSFTP.do_every_x_mins Then
                sftpTick = 0
                reactToChange("T")
            Else
                sftpTick += 1
            End If
        End If

        'export 
        If lastHourExportRan <> Hour(Now) Then
            lastHourExportRan = Hour(Now)
            ' Commas are wrapped around both the list and the hour so only whole numbers match.
            ' For example, ExportWhen1 "6,18" becomes ",6,18,"; hour 18 finds ",18,", but hour 8
            ' does not match inside 18.
            If InStr("," & SystemSettings.GeneralSetting.ExportWhen1 & ",", "," & Hour(Now()) & ",") Then
                reactToChange("1")
            End If
            If InStr("," & SystemSettings.GeneralSetting.ExportWhen2 & ",", "," & Hour(Now()) & ",") Then
                reactToChange("2")
            End If
            If InStr("," & SystemSettings.GeneralSetting.ExportWhen3 & ",", "," & Hour(Now()) & ",") Then
                reactToChange("3")
            End If
        End If

        If LastHour = 0 Then
            LastHour = Hour(Now)
        Else
            If LastHour <> Hour(Now) And Not ShutDown Then
                ' On the first tick of each new hour, outside shut-down hours, uploads the latest
                ' Error and Warning log sections.
                Dim cs As New GardetiaSyncSettings(LogDirectory)
                cs.getFileDatesFromServer(GardetiaServer.ProgramName, GardetiaServer.LicenseNo)
                cs.sendLastSectionOfIfChanged("Error1.log", "Errors", LogDirectory, 2)
                cs.sendLastSectionOfIfChanged("Warning1.log", "Warning", LogDirectory, 2)

                LastHour = Hour(Now)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Reports whether the current hour falls in the configured closed period. It also handles the
    ''' first detection each day.
    ''' </summary>
    Public Function isShutDown() As Boolean
        Static ReportedOnDay$ = ""

        With SystemSettings.GeneralSetting
            isShutDown = False
            ' Start and end both 0 means no closed period.
            If .close_between_hour_start = 0 And .close_between_hour_end = 0 Then
            Else
                ' Closed when the hour is below start and at or above end. For example, start 22
                ' and end 6 gives closed for hours 6 to 21 and open for 22 through 5.
                If (Hour(Now()) < .close_between_hour_start) And (Hour(Now()) >= .close_between_hour_end) Then isShutDown = True
            End If

            ' ReportedOnDay is Static, so the message and toolkit close happen once per calendar
            ' day. Later calls that day just return True.
            If isShutDown = True And ReportedOnDay <> Format(Now(), "yyyyMMdd") Then
                Status.LogAndRecordActivityMessage("Shut down between:" & .close_between_hour_start & "  " & .close_between_hour_end)
                ReportedOnDay = Format(Now(), "yyyyMMdd")
                OpenCloseSDKTimer.CloseToolkit()

            End If

        End With

    End Function

    Private Sub MenuItem22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem22.Click
        Tools.file.OpenDocument(MainDir & "\XMLSettings.mdb")

    End Sub

    Private Sub MenuItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem23.Click
        If MsgBox("This will export all common data to CSV file, in the import directory.  Continue?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Ok Then
            ' Sets the busy flag itself so the timers and other menu actions skip work meanwhile.
            ' Recording the hour also stops Timer1 queuing this hour's scheduled exports.
            If ImportExportAlreadyRunning = False Then
                ImportExportAlreadyRunning = True
                lastHourExportRan = Now.Hour
                Dim IsOpen = OpenCloseSDKTimer.OpenToolkit(SystemSettings.GeneralSetting.CompanyCode, SystemSettings.GeneralSetting.UserName, SystemSettings.GeneralSetting.Password)
                ' OpenToolkit signals failure by returning "#INVALID", which is logged as an error
                ' with the configured company code.
                If IsOpen <> "#INVALID" Then
                Else
                    Status.LogAndRecordErrorMessage("Error: Export cannot open IRIS Exchequer Company OLEcode " & SystemSettings.GeneralSetting.CompanyCode & " set in system settings.  Is this code valid for installation?", "")
                End If
                ReadSettingsAgain()
                ImportExportAlreadyRunning = False

            End If
        End If
    End Sub

    Private Sub InpVersion2_MaskInputRejected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles InpVersion2.MaskInputRejected

    End Sub

    Private Sub MenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        Tools.file.ExecuteProcess(export.settings.general.CSVFilePath, 0, 0)
    End Sub

    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        Tools.file.ExecuteProcess(SystemSettings.GeneralSetting.XMLFilePath, 0, 0)

    End Sub
    ''' <summary>
    ''' Disabled before initialise runs, so startup happens only once even if initialise is slow or
    ''' fails.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        initialise()
    End Sub


    Private Sub InpVersion_MaskInputRejected(sender As Object, e As MaskInputRejectedEventArgs) Handles InpVersion.MaskInputRejected

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Clipboard.SetText(Label4.Text)

    End Sub

    Private Sub MenuItem30_Click(sender As Object, e As EventArgs) Handles MenuItem30.Click
        Dim ok = MsgBox("Are you sure you want to change the Accounts application the XML API works with?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Globals.ApplicationName)

        If ok = MsgBoxResult.Yes Then
            ' Replaces AccountsAppID, which later exports and file names read.
            settings.AccountsAppID = Globals.askForApplication()
        End If

    End Sub

    Private Sub MenuItem31_Click(sender As Object, e As EventArgs)
        registrationV2.openAccountInBrowser()
    End Sub


    Private Sub MenuItem15_Click(sender As Object, e As EventArgs) Handles MenuItem15.Click
        ' If the entry cannot be converted, for example after Cancel, the assignment is skipped.
        ' The check below then sees whatever value the property already held.
        On Error Resume Next

        export.overideNumberOfMonthOnNextExport = InputBox("Export Transaction X days back (1 for all):", "Export Now", export.settings.general.sinceXdays)
        ' Queues the hour-1 export only for a positive value, and it runs on the next TimerReact
        ' tick.
        If export.overideNumberOfMonthOnNextExport > 0 Then
            reactToChange("1")
        End If
    End Sub

    Private Sub MenuItem17_Click(sender As Object, e As EventArgs) Handles MenuItem17.Click
        Tools.file.ExecuteProcess(export.settings.general.CSVFilePath, 0, 0)

    End Sub

    Private Sub MenuItem18_Click(sender As Object, e As EventArgs) Handles MenuItem18.Click
        reactToChange("2")

    End Sub

    Private Sub MenuItem21_Click(sender As Object, e As EventArgs) Handles MenuItem21.Click
        registrationV2.openAccountInBrowser()

    End Sub

    Private Sub MenuItem1_Click(sender As Object, e As EventArgs) Handles MenuItem1.Click
        Dim t As New XMLtagToFile
        t.getTagsToFile()
    End Sub

    Private Sub ButtonStopExport_Click(sender As Object, e As EventArgs) Handles ButtonStopExport.Click
        ' Only raises the flag. Whatever export reads StopExport decides when to stop.
        StopExport = True

    End Sub
    Sub putOnClipbaord(t As String)
        ' A clipboard failure is skipped, so the text is still written to the activity log.
        On Error Resume Next
        Clipboard.Clear()
        Clipboard.SetText(t)
        Status.LogAndRecordActivityMessage(t)

    End Sub

End Class
