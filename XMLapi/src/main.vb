Imports System.IO
Imports Sage200onlineLib

Module main
    ''' <summary>
    ''' Caps both the on-screen list and the StatusLine history. StatusLine(ListItemMaxCount)
    ''' declares indexes 0 to 50, so the array holds 51 entries.
    ''' </summary>
    Private Const ListItemMaxCount As Integer = 50
    Public watchTranslatorDirectory As FileSystemWatcher
    Public watchXMLDirectory As FileSystemWatcher
    Public InhibitDirectory As FileSystemWatcher
    Public watchSystemSettings As FileSystemWatcher
    Dim x As Integer
    Dim StatusLine(ListItemMaxCount) As String
    ''' <summary>
    ''' Lets only one caller at a time change the status list box and the StatusLine array in
    ''' LogToStatus.
    ''' </summary>
    Dim UpdateScreenlock As New Object
    ''' <summary>
    ''' Lets only one import run at a time inside ImportAllFilesInDirectory.
    ''' </summary>
    Dim ImportLock As New Object

    <STAThread()>
    Sub Start()
        ' The wait form stays visible through startup, and its label is updated before each stage.
        Dim frmThatsMe As New frmPleaseWait
        Dim ErrMessage As String = ""

        frmThatsMe.Text = "Starting:" + Application.ProductName
        frmThatsMe.Show()
        ' The flag file switches to developer mode. Developer mode overrides MainDir, the accounts
        ' data path and the database connection string further down.
        If My.Computer.FileSystem.FileExists("C:\ThisIsAdevMachine.flg") Then runningOnDevMachine = True
        ' Command() returns the raw command-line text, and the fixed default below replaces it
        ' when nothing was passed.
        Dim CommandLineArg As String = Command()
        If CommandLineArg = "" Then
            CommandLineArg = "ALOPSTJaiocm"
        End If

        Try
            frmThatsMe.Label1.Text = "Loading Settings"
            ' DoEvents lets the wait form repaint its new label, because the rest of startup runs
            ' on this same thread.
            Application.DoEvents()

            'Initalize paths:
            MainDir = IO.Path.GetDirectoryName(Application.ExecutablePath)
            ' SystemSettings must exist before the Select Case, because the "50" branch sets type
            ' codes on it.
            SystemSettings = New SysSettings

            ' Do we need to find out the application?

            settings.AccountsAppID = "200"

            ' Do we already have workingWith.txt in this directory?

            Dim LastApplicationSelected As String = ""
            Dim applicationToWorkWith As String = ""

            Dim WorkingWithFileName As String = MainDir + "\workingWith.txt"

            ' ReadFileToText returns False when workingWith.txt can't be read, and then the user
            ' is asked to pick the application. Otherwise the file's text is used directly as the
            ' application ID.
            If Not Tools.file.ReadFileToText(WorkingWithFileName, LastApplicationSelected) Then
                settings.AccountsAppID = askForApplication()     ' find out which application we are making an XML wrapper for
            Else
                settings.AccountsAppID = LastApplicationSelected
            End If

            ' Each ID picks the accounts object and display name. An ID that matches no case skips
            ' all of these assignments and creates no accounts object here.
            Select Case settings.AccountsAppID
                Case "200"
                    settings.AccountsName = "Sage 200"
                    settings.XMLrecordName = "sage200Data"
                    sageOnLine = New sage200online
                    applicationToWorkWith = settings.AccountsName

                    If runningOnDevMachine Then
                        MainDir = "c:\Projects\vbnet\Projects\WelneNexV2\WelneNex200_2015\WelneNexXML\TestSystem"
                    End If

                ' "200STD" and "200EXT" set identical values. Unlike "200" and "50", neither sets
                ' XMLrecordName.
                Case "200STD"

                    settings.AccountsName = "Sage 200 Standard"
                    sageOnLine = New sage200online
                    applicationToWorkWith = "200Online"

                    If runningOnDevMachine Then
                        ' In developer mode the test folder name carries the application ID as a
                        ' suffix, for example TestSystem200STD.
                        MainDir = "D:\Projects\vbnet\Projects\WelneNexV2\XML_API\TestSystem" + settings.AccountsAppID
                    End If

                Case "200EXT"

                    settings.AccountsName = "Sage 200 Standard"
                    sageOnLine = New sage200online
                    applicationToWorkWith = "200Online"

                    If runningOnDevMachine Then
                        MainDir = "D:\Projects\vbnet\Projects\WelneNexV2\XML_API\TestSystem" + settings.AccountsAppID
                    End If


                Case "50"

                    'Line 50:  
                    settings.AccountsName = "Sage 50"
                    settings.XMLrecordName = "sage50Data"
                    Acc = New SageLine50

                    applicationToWorkWith = settings.AccountsName

                    If runningOnDevMachine Then
                        MainDir = "D:\Projects\vbnet\Projects\WelneNexV2\XML_API\TestSystem" + settings.AccountsAppID
                    End If

                    ' setup data directory

                    Dim localMachineString As String

                    ' In developer mode the data folder is named by the year 2011 +
                    ' (AccountsAppVersion − 17). For example, version 24 gives 2011 + 7 = 2018.
                    If runningOnDevMachine Then
                        'we should be pointing to....
                        Acc.SoftwareDataPath = "C:\ProgramData\Sage\Accounts\" + CStr(CLng(2011) + (settings.AccountsAppVersion - 17))
                    Else

                        localMachineString = Tools.Registry.getLocalMachine64("SOFTWARE\Sage\Line 50\SettingsFolder", "", "")
                        If localMachineString = "" Then
                            localMachineString = Tools.Registry.getLocalMachine64("SOFTWARE\Sage\Line 50\SettingsFolder", "", "")
                        End If
                        ' Outside developer mode the path comes from the local-machine registry
                        ' value and stays empty if that value is missing.
                        Acc.SoftwareDataPath = localMachineString

                    End If

                    ' This is the fallback chain for an empty data path. First the per-user
                    ' registry value is tried. If that folder doesn't exist, the user picks one in
                    ' frmFindFolder, and the choice is saved back to the same per-user key so the
                    ' next start finds it. ErrMessage records this source and is logged later by
                    ' StartDirectoryMonitoring.
                    If Acc.SoftwareDataPath = "" Then
                        Acc.SoftwareDataPath = Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "SoftwareDataPath", "")
                        ErrMessage = "Sage data set in registery by User\Software\" & settingsRegNameOnServer & "\Settings"

                        If Not Directory.Exists(Acc.SoftwareDataPath) Then
                            Dim frmF As New frmFindFolder
                            frmF.ShowDialog()
                            Acc.SoftwareDataPath = frmF.ret
                            Tools.Registry.SaveLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "SoftwareDataPath", Acc.SoftwareDataPath)
                        End If
                    End If

                    ' These type codes are set only for the "50" application.
                    SystemSettings.TransactionNomSetting.TypeCode = "Sage50TransNom"
                    SystemSettings.TransactionSetting.TypeCode = "Sage50Trans"
                    SystemSettings.custSettingClass.TypeCode = "Sage50cust"
                    SystemSettings.suppSettingClass.TypeCode = "Sage50supp"

            End Select


            ApplicationName = "XML API for " + settings.AccountsName
            ' The application ID is appended to the registry name so each application keeps its
            ' own registry settings. For example, settings.settingsRegName followed by "50".
            settings.settingsRegName = settings.settingsRegName & settings.AccountsAppID

            LogToStatus("System Reading XML_API_Settings.xml", True)

            ' Both folders are created before LoadSettings, which reads its three files from the
            ' Settings folder. Each file name is prefixed with the application ID, for example
            ' 200_XML_API_Settings.xml.
            SystemSettings.Paths.Settings = MainDir + "\Settings"
            Tools.file.CheckDirectoryExistsOrCreate(SystemSettings.Paths.Settings)

            SystemSettings.Paths.cacheDirectory = MainDir + "\cache\"
            Tools.file.CheckDirectoryExistsOrCreate(SystemSettings.Paths.cacheDirectory)

            ' load settings for translations.
            SystemSettings.LoadSettings(SystemSettings, SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_Settings.xml", SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_mappings.xml", SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_SettingsPro.xml")

            ' Directory paths
            If InStr(SystemSettings.GeneralSetting.XMLFilePath, ":") = 0 And InStr(SystemSettings.GeneralSetting.XMLFilePath, "\\") = 0 And Not Path.IsPathRooted(SystemSettings.GeneralSetting.XMLFilePath) Then
                ' no path defined - should this be in the settings - really?
                SystemSettings.GeneralSetting.XMLFilePath = MainDir + "\IN"
            End If

            ' The mapping database file name comes from the settings just loaded, so this step
            ' must come after LoadSettings.
            If runningOnDevMachine Then
                DBConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=D:\Sage\WelneNex\Definitions.mdb;Jet OLEDB:Database Password=<database-password>;"
            Else
                DBConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" + MainDir + "\" + SystemSettings.GeneralSetting.DataMappaingsDB + "';Jet OLEDB:Database Password=<database-password>;"
            End If

            'Export settings

            export.settings.SetSettingsFolderAndName(SystemSettings.Paths.Settings, settings.AccountsAppID + "_XML_API_Export_Settings.xml")
            ' The export settings file is named per application in the same Settings folder and
            ' must be loaded before its CSV path is checked.
            export.settings.load()

            ' An empty CSV path means it was never set. The default OUT folder is created, company
            ' codes are extracted from the general CompanyCode setting split on ",", and the
            ' result is saved so the default persists.
            If export.settings.general.CSVFilePath = "" Then
                ' default is .\OUT directory with company code to link 
                export.settings.general.CSVFilePath = MainDir + "\OUT"
                Tools.file.CheckDirectoryExistsOrCreate(export.settings.general.CSVFilePath)
                export.settings.general.CompanyCodes = Tools.Text.ExtractCode(SystemSettings.GeneralSetting.CompanyCode, False, ",")
                export.settings.save()
            End If


            With SystemSettings.Paths
                ' The log folder first points at MainDir so messages written before the XML path
                ' is checked still have somewhere to go. It is moved to the XML path's logs folder
                ' further down.
                LogDirectory = MainDir
                .LogDirectory = MainDir
                .ProgDirectory = MainDir
                .StatusDirectory = MainDir + "\Status"

                ' Error checking.
                'main operating directory of XML API is defined in parameter table
                If Not Directory.Exists(SystemSettings.GeneralSetting.XMLFilePath) Then
                    ' A missing XML folder is only logged. Startup carries on, and the folder
                    ' watcher setup later fails on this path.
                    Status.LogAndRecordErrorMessage("XML path does not exist! " + SystemSettings.GeneralSetting.XMLFilePath, "")
                End If

                ' check we have a logs directory.

                If Not Directory.Exists(SystemSettings.GeneralSetting.XMLFilePath + "\logs") Then
                    ' If the logs folder can't be created, the user gets a message box and startup
                    ' continues.
                    Try
                        Directory.CreateDirectory(SystemSettings.GeneralSetting.XMLFilePath + "\logs")
                    Catch ex As Exception
                        MsgBox("The program does not have full access to " + SystemSettings.GeneralSetting.XMLFilePath + " please sleect a different directory in settings or give full permissions.   Auto import will NOT be enabled until resolved.", MsgBoxStyle.Information, ApplicationName)
                    End Try
                End If

                ' Three copies of the log location are kept in step: the module variable,
                ' Paths.LogDirectory and Tools.logs.LogDirectory.
                LogDirectory = SystemSettings.GeneralSetting.XMLFilePath + "\logs"
                .LogDirectory = LogDirectory
                Tools.logs.LogDirectory = LogDirectory

                .MainDirectory = SystemSettings.GeneralSetting.XMLFilePath

                ' All working subfolders hang off the configured XML path, not off MainDir.
                .FailedXML = SystemSettings.GeneralSetting.XMLFilePath + "\FailedXML"
                .ImportedXML = SystemSettings.GeneralSetting.XMLFilePath + "\ImportedXML"
                .InhibitDirectory = SystemSettings.GeneralSetting.XMLFilePath + "\Inhibit"
                .ImportedConformation = SystemSettings.GeneralSetting.XMLFilePath + "\ImportedConformation"

                .TempDirectory = MainDir

                'create subdirectories if they don't exist

                ' Following has no error detection as is default (probaly and not important that we have this directory - as we tested it above is missing)

                If Not Directory.Exists(.FailedXML) Then
                    ' Creation errors for these subfolders are swallowed, so a missing folder
                    ' shows up only when it is used.
                    Try
                        Directory.CreateDirectory(.FailedXML)
                    Catch ex As Exception
                    End Try
                End If

                If Not Directory.Exists(.ImportedXML) Then
                    Try
                        Directory.CreateDirectory(.ImportedXML)
                    Catch ex As Exception
                    End Try
                End If
                If Not Directory.Exists(.InhibitDirectory) Then
                    Try
                        Directory.CreateDirectory(.InhibitDirectory)
                    Catch ex As Exception
                    End Try
                End If

                If Not Directory.Exists(.ImportedConformation) Then
                    Try
                        Directory.CreateDirectory(.ImportedConformation)
                    Catch ex As Exception
                    End Try
                End If

                ' Called only after every Paths member above has been assigned.
                WriteSettingsForControl()
            End With


            ' Only Pro registrations are warned about a missing export folder. Startup continues
            ' either way.
            If registration.IsPro() Then
                If Not Directory.Exists(export.settings.general.CSVFilePath) Then
                    MsgBox("You have the Pro version of XML API, directory '" + export.settings.general.CSVFilePath + "' does not exits for exporting data too.  Please create or resolve in the 'Pro >> Settings' menu.", MsgBoxStyle.Information, ApplicationName)
                End If
            End If

            frmThatsMe.Label1.Text = "Starting directory monitoring"
            Application.DoEvents()

            ' ErrMessage carries the registry note from the "50" fallback so it is written to the
            ' activity log.
            StartDirectoryMonitoring(ErrMessage)

            frmThatsMe.Label1.Text = "Reading settings"
            Application.DoEvents()

            ' The mappings file name matches the one passed to LoadSettings, and it must be set
            ' before xmlObj reads its settings.
            mappings.setFilename(SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_mappings.xml")
            xmlObj.readInSettings()

            frmThatsMe.Label1.Text = "Initialise " + settings.AccountsName

            Application.DoEvents()

            ' End stops the process at once, so a detected date format problem prevents the main
            ' form from opening.
            If WarnAmericanDate() Then
                End
            End If
            ' Marks work as pending so the main form checks the IN folder from the start rather
            ' than waiting for a watcher event.
            SomethingNeedsImporting = True

            frmThatsMe.Close()
            frmThatsMe = Nothing
            ' ShowDialog blocks until the main form closes, and Start returns only after that.
            MainForm.ShowDialog()

        Catch e As Exception
            ' Inside this Catch, Err.Description holds the caught exception's message. The text
            ' includes the connection string whatever stage actually failed.
            Dim strError As String = "Error in opening XML_API_Settings table in DB " + DBConnectionString + vbCrLf + "ErrorMessage:  " + Err.Description

            Status.LogAndRecordErrorMessage(strError, "")
            Return
        Finally
            ' On the normal path the wait form was already closed and set to Nothing, so this
            ' hides it only after an exception.
            If Not IsNothing(frmThatsMe) Then
                frmThatsMe.Hide()
                frmThatsMe = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Watches the IN, Settings and Inhibit folders, and the translator's files in IN, as the start
    ''' sets them up.
    ''' </summary>
    Sub StartDirectoryMonitoring(ErrMessage As String)
        ' Any exception here, including a watcher Path set to a folder that doesn't exist, ends
        ' setup at that point. Watchers created before the failure are kept, and the error is
        ' logged.
        Try

            watchXMLDirectory = New FileSystemWatcher
            ' Paths with this system's folder separator: under Mono a watcher on a path with backslashes raises no events.
        watchXMLDirectory.Path = SystemSettings.GeneralSetting.XMLFilePath.Replace("\", Path.DirectorySeparatorChar)
            ' File name, folder name, write and access changes all count, so a single dropped file
            ' can raise several events.
            watchXMLDirectory.NotifyFilter =
                (NotifyFilters.FileName Or
                 NotifyFilters.DirectoryName Or
                 NotifyFilters.LastWrite Or
                 NotifyFilters.LastAccess)

            watchSystemSettings = New FileSystemWatcher
            watchSystemSettings.Path = SystemSettings.Paths.Settings.Replace("\", Path.DirectorySeparatorChar)
            watchSystemSettings.NotifyFilter =
                (NotifyFilters.FileName Or
                     NotifyFilters.DirectoryName Or
                     NotifyFilters.LastWrite Or
                     NotifyFilters.LastAccess)


            InhibitDirectory = New FileSystemWatcher
            InhibitDirectory.Path = SystemSettings.Paths.InhibitDirectory.Replace("\", Path.DirectorySeparatorChar)
            InhibitDirectory.NotifyFilter =
            (NotifyFilters.FileName Or
                NotifyFilters.DirectoryName Or
                NotifyFilters.LastWrite Or
                NotifyFilters.LastAccess)

            ' The translator watcher starts only when both a file pattern and a command are
            ' configured. It reacts only to newly created files matching that pattern.
            If SystemSettings.Translator.file_of_type <> "" And SystemSettings.Translator.execute <> "" Then
                watchTranslatorDirectory = New FileSystemWatcher
                watchTranslatorDirectory.Path = SystemSettings.GeneralSetting.XMLFilePath.Replace("\", Path.DirectorySeparatorChar)
                watchTranslatorDirectory.NotifyFilter =
                    (NotifyFilters.FileName Or
                     NotifyFilters.DirectoryName Or
                     NotifyFilters.LastWrite Or
                     NotifyFilters.LastAccess)

                watchTranslatorDirectory.Filter = SystemSettings.Translator.file_of_type

                AddHandler watchTranslatorDirectory.Created, New FileSystemEventHandler(AddressOf watchwatchTranslatorDirectoryHaveChanged)

                watchTranslatorDirectory.EnableRaisingEvents = True

            End If

            ' Each watcher reports to the main form with a one-letter code: "F" for IN files, "S"
            ' for settings and "I" for the inhibit folder.
            AddHandler watchXMLDirectory.Changed, New FileSystemEventHandler(AddressOf watchwatchXMLDirectoryHaveChanged)
            AddHandler watchXMLDirectory.Created, New FileSystemEventHandler(AddressOf watchwatchXMLDirectoryHaveChanged)

            AddHandler watchSystemSettings.Created, New FileSystemEventHandler(AddressOf watchSystemSettingsDirectoryHaveChanged)
            AddHandler watchSystemSettings.Changed, New FileSystemEventHandler(AddressOf watchSystemSettingsDirectoryHaveChanged)

            ' Both the creation and the deletion of files in the inhibit folder are reported, so
            ' adding or removing the flag file is noticed.
            AddHandler InhibitDirectory.Deleted, New FileSystemEventHandler(AddressOf InhibitDirectoryHaveChanged)
            AddHandler InhibitDirectory.Created, New FileSystemEventHandler(AddressOf InhibitDirectoryHaveChanged)

            ' The IN watcher always has handlers attached, but it raises events only when
            ' automatic import is on. Otherwise imports wait for the button.
            If SystemSettings.GeneralSetting.ImportAutomatically Then
                watchXMLDirectory.EnableRaisingEvents = True
                watchXMLDirectory.Filter = "*.xml"
                Status.LogAndRecordActivityMessage("Will import, in 60 secs, when XML files hit " + SystemSettings.GeneralSetting.XMLFilePath)   ' start watching

                ' A value of 0 means mail is not polled, so no schedule message is logged.
                If SystemSettings.ImportFromMail.bymail_do_every_x_mins <> 0 Then
                    Status.LogAndRecordActivityMessage("Get mail every " & SystemSettings.ImportFromMail.bymail_do_every_x_mins & " mins")
                End If

                Status.LogAndRecordActivityMessage("Will shut down between " & SystemSettings.GeneralSetting.close_between_hour_start & " - " & SystemSettings.GeneralSetting.close_between_hour_end & " hours for backup")

            Else
                Status.LogAndRecordActivityMessage("Wait for user to press [IMPORT] button")
            End If

            ' The settings and inhibit watchers are enabled whatever the import mode, so settings
            ' changes are noticed while the program runs.
            watchSystemSettings.EnableRaisingEvents = True


            InhibitDirectory.EnableRaisingEvents = True

            'setting locks to monitor directory -- if program is running for a while and a user changes the settings. 

            Status.LogAndRecordActivityMessage("XML API Field mappings defined in " + SystemSettings.GeneralSetting.DataMappaingsDB)

            ' ErrMessage is non-empty only when the "50" data path came from the per-user registry
            ' fallback.
            If ErrMessage <> "" Then
                ' need to write this to status log
                Status.LogAndRecordActivityMessage(ErrMessage)
            End If


            Status.LogAndRecordActivityMessage("System Initialised " + Globals.ApplicationVersion)

        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Folder monitoring could not start: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the newest message first in both the list box and StatusLine, each with an HH:mm:ss
    ''' time stamp. The lock stops concurrent callers from interleaving their inserts and shifts.
    ''' </summary>
    Function LogToStatus(ByVal text As String, Optional ByVal DontLogToDB As Integer = 0)

        SyncLock (UpdateScreenlock)
            Try
                ' Errors inserting into the list box are ignored, but the StatusLine history is
                ' still updated.
                MainForm.ListBox1.Items.Insert(0, Format(Now, "HH:mm:ss") + " " + text)
            Catch ex As Exception
            End Try
            ' At most one item is added per call, so removing index 50 brings the box back to 50
            ' items.
            If MainForm.ListBox1.Items.Count > ListItemMaxCount Then
                MainForm.ListBox1.Items.RemoveAt(ListItemMaxCount)
            End If

            ' The loop runs downward so each entry is copied before it is overwritten. Index 49
            ' moves to 50, then 48 moves to 49, and so on. The old index-50 entry is dropped, and
            ' index 0 is then free for the new line.
            For x As Long = ListItemMaxCount - 1 To 0 Step -1
                StatusLine(x + 1) = StatusLine(x)
            Next
            StatusLine(0) = Format(Now, "HH:mm:ss") + " " + text
        End SyncLock
        ' DoEvents runs outside the lock so the UI can repaint without holding it.
        System.Windows.Forms.Application.DoEvents()

    End Function

    ' This event is triggered on a scan when a XML file is dropped in the scan directory.
    Sub watchwatchTranslatorDirectoryHaveChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)

        ' e.Name is the file name relative to the watched folder, not a full path.
        Dim filename As String = e.Name
        Dim execute As String = SystemSettings.Translator.execute

        ' The translator runs in the watched folder, where the bare file name is found.
        Tools.file.ExecuteProcess(execute.Replace("_filename_", filename), 0, -1, CType(source, FileSystemWatcher).Path)
    End Sub

    Sub watchSystemSettingsDirectoryHaveChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        ' Events can arrive before the main form exists, and they are dropped until it does.
        If IsNothing(MainForm) Then Return
        MainForm.reactToChange("S")
    End Sub

    ''' <summary>
    ''' Reloads the same three application-prefixed settings files as Start, refreshes xmlObj, and
    ''' copies the two email ids from the general settings.
    ''' </summary>
    Sub ReadSettingsAgain()
        SystemSettings.LoadSettings(SystemSettings, SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_Settings.xml", SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_mappings.xml", SystemSettings.Paths.Settings + "\" + settings.AccountsAppID + "_XML_API_SettingsPro.xml")

        xmlObj.readInSettingsAgain()

        ' to be removed when we have real email and product ascociation
        GardetiaServer.Tock_email_company_id = SystemSettings.GeneralSetting.Tock_email_company_id
        GardetiaServer.Tock_email_product_id = SystemSettings.GeneralSetting.Tock_email_product_id


    End Sub

    ''' <summary>
    ''' Forwards inhibit folder changes to the main form as "I".
    ''' </summary>
    Sub InhibitDirectoryHaveChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If IsNothing(MainForm) Then Return
        MainForm.reactToChange("I")
    End Sub

    ''' <summary>
    ''' Forwards IN folder changes to the main form as "F".
    ''' </summary>
    Sub watchwatchXMLDirectoryHaveChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If IsNothing(MainForm) Then Return
        MainForm.reactToChange("F")
    End Sub

    ''' <summary>
    ''' Returns True when inhibit.flg exists in the inhibit folder. Otherwise the function ends
    ''' without a value, returning Nothing, which converts to False in a Boolean test.
    ''' </summary>
    Function IseGatewayXMLImportInhibited()
        If File.Exists(SystemSettings.Paths.InhibitDirectory + "\inhibit.flg") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' retVal is never set to True here, so the function returns False whether or not an import
    ''' ran.
    ''' </summary>
    Function ImportAllFilesInDirectory(ByVal runManually As Boolean) As Boolean
        ' OK - variables set to allow this process
        Dim retVal As Boolean = False

        ' Nothing is imported while OpenCloseSDKTimer is Nothing.
        If IsNothing(OpenCloseSDKTimer) Then retVal = False : Exit Function

        SyncLock (ImportLock)
            ' ImportExportAlreadyRunning is True only while the import runs under ImportLock.
            ImportExportAlreadyRunning = True
            importFiles.ImportAllFilesInDirectory(runManually)
            ImportExportAlreadyRunning = False
        End SyncLock

        Return retVal
    End Function

    ''' <summary>
    ''' Returns True, after warning the user and logging, when the system short date matches neither
    ''' day/month/2-digit-year nor day/month/4-digit-year. Otherwise it ends without a Return,
    ''' giving False.
    ''' </summary>
    Function WarnAmericanDate() As Boolean

        Dim message As String

        ' The "/" in these custom formats becomes the system date separator, so only the field
        ' order and padding decide the result. For example, a M/d/yyyy pattern puts the month
        ' first and always triggers the warning. A d/M/yyyy pattern triggers it only when the day
        ' or month has a single digit.
        If Format(Now, "dd/MM/yy") <> Format(Now, "Short date") And Format(Now, "dd/MM/yyyy") <> Format(Now, "Short date") Then
            message = "You may have American data format set on this computer, please check and rectify in reginal settings (within windows control panel)." + vbCrLf + vbCrLf
            ' TopMsgBox shows the warning to the user, and the same text is then logged as an
            ' activity message.
            TopMsgBox(message, vbInformation)

            Status.LogAndRecordActivityMessage("You may have American data format set on this computer, please check and rectify.")

            Return True
        End If
    End Function

End Module
