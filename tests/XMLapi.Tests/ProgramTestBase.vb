Imports System.IO
Imports System.Windows.Forms
Imports XMLapi
Imports XMLapi.Globals

''' <summary>
''' Sets the program up as Startup.Main and main.Start do for "50", without the forms: a fresh
''' program folder with a copy of the desktop accounts' demo company (stubs/SageDataObject), the
''' settings files in Settings and the IN folder with its sub-folders.
''' </summary>
Public MustInherit Class ProgramTestBase
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets its own folder named by a new Guid, so tests share no files; Dispose
    ''' deletes it.
    ''' </summary>
    Protected ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "XMLapiProgram_" & Guid.NewGuid.ToString("N"))
    Protected ReadOnly DataFolder As String = Path.Combine(Root, "Data")
    Protected ReadOnly InDir As String

    ''' <summary>
    ''' mappingRules is placed inside the &lt;mappings1&gt; root of the mappings file. The default
    ''' "" leaves the root empty.
    ''' </summary>
    Protected Sub New(Optional mappingRules As String = "")
        ' A fresh copy of the demo company per test lets imports write its tables without
        ' affecting other tests.
        CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DemoData"), DataFolder)
        ' Every global the program uses is replaced with a new instance, so nothing set by an
        ' earlier test in the same process remains. MainForm is created but not shown.
        MainDir = Root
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
        SystemSettings = New SysSettings

        settings.AccountsAppID = "50"
        settings.AccountsName = "Sage 50"
        settings.XMLrecordName = "sage50Data"
        acc = New SageLine50
        acc.SoftwareDataPath = DataFolder
        SystemSettings.TransactionNomSetting.TypeCode = "Sage50TransNom"
        SystemSettings.TransactionSetting.TypeCode = "Sage50Trans"
        SystemSettings.custSettingClass.TypeCode = "Sage50cust"
        SystemSettings.suppSettingClass.TypeCode = "Sage50supp"
        ApplicationName = "XML API for Sage 50"

        With SystemSettings.Paths
            .Settings = Root & "\Settings"
            .cacheDirectory = Root & "\cache\"
            Directory.CreateDirectory(.Settings)
            ' The mappings file is written before LoadSettings so the load reads these rules. The
            ' other two settings files do not exist yet in the new folder.
            File.WriteAllText(.Settings & "\50_XML_API_mappings.xml", "<mappings1>" & vbLf & mappingRules & vbLf & "</mappings1>")
            SystemSettings.LoadSettings(SystemSettings, .Settings & "\50_XML_API_Settings.xml", .Settings & "\50_XML_API_mappings.xml", .Settings & "\50_XML_API_SettingsPro.xml")
            ' CompanyCode and XMLFilePath are set after the load, so these values win over
            ' anything the load gave.
            SystemSettings.GeneralSetting.CompanyCode = "DEMO01"
            SystemSettings.GeneralSetting.XMLFilePath = Root & "\IN"
            InDir = SystemSettings.GeneralSetting.XMLFilePath
            ' The database file name comes from the loaded DataMappaingsDB setting, which is why
            ' this line follows LoadSettings.
            DBConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source='" & Root & "\" & SystemSettings.GeneralSetting.DataMappaingsDB & "';"
            export.settings.SetSettingsFolderAndName(.Settings, "50_XML_API_Export_Settings.xml")
            export.settings.load()
            export.settings.general.CSVFilePath = Root & "\OUT"
            export.settings.general.CompanyCodes = "DEMO01"

            ' Logs live under IN. Tools.logs is pointed at the same folder below, so both log
            ' writers use one place.
            LogDirectory = InDir & "\logs"
            .LogDirectory = LogDirectory
            .ProgDirectory = Root
            .MainDirectory = InDir
            .FailedXML = InDir & "\FailedXML"
            .ImportedXML = InDir & "\ImportedXML"
            .InhibitDirectory = InDir & "\Inhibit"
            .ImportedConformation = InDir & "\ImportedConformation"
            .TempDirectory = Root
            ' CreateDirectory does nothing for a folder that already exists, so the list may
            ' overlap.
            For Each d As String In { .LogDirectory, .FailedXML, .ImportedXML, .InhibitDirectory, .ImportedConformation, export.settings.general.CSVFilePath}
                Directory.CreateDirectory(d)
            Next
            Tools.logs.LogDirectory = LogDirectory
        End With
        mappings.setFilename(SystemSettings.Paths.Settings & "\50_XML_API_mappings.xml")
        xmlObj.readInSettings()
        ' This comes last because it takes the MainForm created above.
        OpenCloseSDKTimer = New ZOpenCloseSDKTimer(MainForm)
    End Sub

    ''' <summary>Runs act while answering the first visible dialog of type T with answer.</summary>
    Friend Shared Sub WithDialog(Of T As Form)(answer As Action(Of T), act As Action)
        ' The handler runs each time a message loop goes idle, including the loop of a modal
        ' dialog opened by act. Hidden forms of type T are skipped, and the answer is applied
        ' again on each idle while the dialog stays visible.
        Dim h As EventHandler = Sub()
                                    Dim f = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                    If f IsNot Nothing Then answer(f)
                                End Sub
        AddHandler Application.Idle, h
        Try
            act()
        Finally
            ' Removed in Finally, so a failing act does not leave the handler answering dialogs in
            ' later tests.
            RemoveHandler Application.Idle, h
        End Try
    End Sub

    ''' <summary>Lets watchers, timers and started programs work until done, for at most 20 s.</summary>
    Protected Shared Function WaitFor(done As Func(Of Boolean)) As Boolean
        Dim giveUp As Date = Now.AddSeconds(20)
        ' Or evaluates both sides, so done runs on every pass. DoEvents lets the watcher events
        ' and form timers queued for this thread run.
        Do Until done() Or Now > giveUp
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        ' done is checked once more after the loop, so the result reflects the state after the
        ' last wait.
        Return done()
    End Function

    Friend Shared Sub CopyFolder(source As String, target As String)
        For Each f As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            ' The target path is target plus the part of f after source. For example,
            ' source/DEMO/x.txt becomes target/DEMO/x.txt. File.Copy throws if that file already
            ' exists.
            Dim t As String = target & f.Substring(source.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(t))
            File.Copy(f, t)
        Next
    End Sub

    ''' <summary>The company's table file as text (the stand-in keeps one file per table).</summary>
    Protected Function Table(name As String) As String
        Dim f As String = Path.Combine(DataFolder, "DEMO", name & ".txt")
        ' A table that does not exist yet gives "", so a Contains check keeps failing until it
        ' appears.
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    ''' <summary>Puts an XML file of the template shape (root sage50Data) in the IN folder.</summary>
    Protected Function DropInIN(fileName As String, records As String) As String
        Dim f As String = InDir & "\" & fileName
        ' The records are wrapped in the <sage50Data> root after an XML declaration. The full path
        ' is returned so tests can check the file afterwards.
        File.WriteAllText(f, "<?xml version=""1.0""?>" & vbLf & "<sage50Data>" & vbLf & records & vbLf & "</sage50Data>")
        Return f
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' The accounts databases are closed before Root is deleted. Any failure is swallowed
            ' so cleanup never fails a test.
            If Not IsNothing(acc) Then acc.CloseDatabaseALL()
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
