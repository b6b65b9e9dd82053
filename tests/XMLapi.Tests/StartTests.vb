Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports XMLapi
Imports XMLapi.Globals

''' <summary>
''' The start's settings, what System Settings saves and the next start loads, and the folder
''' watchers that the start sets up.
''' </summary>
Public Class StartTests
    Inherits ProgramTestBase

    <Fact>
    Public Sub Settings_SaveThenLoadGivesBackWhatWasSaved()
        ' save writes this file, the same name the base constructor loaded from.
        Dim f As String = SystemSettings.Paths.Settings & "\50_XML_API_Settings.xml"
        With SystemSettings
            .GeneralSetting.UserName = "MANAGER"
            .GeneralSetting.Password = "company pw"
            .GeneralSetting.DeleteImportedFiles = True
            .GeneralSetting.close_between_hour_start = 6
            .GeneralSetting.ImportAutomatically = False
            .ImportFromMail.bymail_incoming_server = "localhost"
            ' The port is a string setting and comes back as "1143".
            .ImportFromMail.bymail_incoming_port = "1143"
            .ImportFromMail.bymail_password = "mail pw"
            .ImportFromMail.bymail_do_every_x_mins = 5
            .ImportFromSFTP.HostName = "127.0.0.1"
            .ImportFromSFTP.Password = "sftp pw"
            .ImportFromSFTP.useSSH = True
            .save()
        End With
        ' A separate SysSettings instance is loaded, so the values can only come from the file.
        Dim l As New SysSettings
        l.LoadSettings(l, f, SystemSettings.Paths.Settings & "\50_XML_API_mappings.xml", "")
        ' Values are compared as strings: CStr turns the Booleans into "True" and "False" and the
        ' numbers into "6" and "5". CompanyCode and XMLFilePath come from the base constructor.
        Assert.Equal({"DEMO01", "MANAGER", "company pw", InDir, "True", "6", "False"},
                     {l.GeneralSetting.CompanyCode, l.GeneralSetting.UserName, l.GeneralSetting.Password, l.GeneralSetting.XMLFilePath,
                      CStr(l.GeneralSetting.DeleteImportedFiles), CStr(l.GeneralSetting.close_between_hour_start), CStr(l.GeneralSetting.ImportAutomatically)})
        Assert.Equal({"localhost", "1143", "mail pw", "5", "127.0.0.1", "sftp pw", "True"},
                     {l.ImportFromMail.bymail_incoming_server, l.ImportFromMail.bymail_incoming_port, l.ImportFromMail.bymail_password,
                      CStr(l.ImportFromMail.bymail_do_every_x_mins), l.ImportFromSFTP.HostName, l.ImportFromSFTP.Password, CStr(l.ImportFromSFTP.useSSH)})
        Dim saved As String = File.ReadAllText(f)
        ' None of the three passwords appears as plain text in the file, even though all three
        ' load back unchanged.
        Assert.False(saved.Contains("company pw") Or saved.Contains("mail pw") Or saved.Contains("sftp pw"))
    End Sub

    <Fact>
    Public Sub Settings_CompanyPickKeepsTheFieldOnCancel()
        Dim f As New frmSettings With {.onStartUp = True}
        f.Show()
        ' Button2 of the company dialog closes it without a pick, so the field keeps DEMO01 from
        ' the base constructor.
        WithDialog(Of frmCompanySelection)(Sub(c) c.Button2.PerformClick(), AddressOf f.Button1.PerformClick)
        Assert.Equal("DEMO01", f.txtCompany.Text)
        f.Close()
    End Sub

    ''' <summary>
    ''' The start's folder watchers (main.StartDirectoryMonitoring) with the main screen's queue
    ''' running, as initialise leaves it: from behind its licence check.
    ''' </summary>
    Private Sub StartWatching()
        ' Both close hours at 0, as the sync test also sets before its tick.
        SystemSettings.GeneralSetting.close_between_hour_start = 0
        SystemSettings.GeneralSetting.close_between_hour_end = 0
        ' This creates the watchers that StopWatching disposes.
        StartDirectoryMonitoring("")
        MainForm.autoImportCheckBox.Checked = True
        ' The flag is private, so it is cleared by reflection.
        GetType(frmMain).GetField("dontProcesAnythingCauseNotStarted", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(MainForm, False)
        ' Re-enabled here, the queue's timer ticks on this thread.
        MainForm.TimerReact.Enabled = False
        ' Turning the timer off and on makes its ticks run on the test thread, which WaitFor pumps
        ' with DoEvents.
        MainForm.TimerReact.Enabled = True
    End Sub

    Private Sub StopWatching()
        ' The timer is stopped first so no tick runs while the watchers are disposed.
        MainForm.TimerReact.Enabled = False
        For Each w As FileSystemWatcher In {watchXMLDirectory, watchSystemSettings, InhibitDirectory, watchTranslatorDirectory}
            ' The Nothing check covers a watcher that was never created. Only
            ' watchTranslatorDirectory is set back to Nothing afterwards.
            If w IsNot Nothing Then w.Dispose()
        Next
        watchTranslatorDirectory = Nothing
    End Sub

    <Fact>
    Public Sub Watchers_ImportAFileDroppedIntoIN()
        SystemSettings.GeneralSetting.ImportAutomatically = True
        StartWatching()
        Try
            Dim dropped As String = DropInIN("dropped.xml", "<Customer><CuCode>DROP01</CuCode><CuName>Dropped Ltd</CuName></Customer>")
            ' Success shows as the line ACCOUNT_REF=DROP01 in the company's SalesRecord table
            ' file. WaitFor pumps messages so the watcher and timer can act.
            Assert.True(WaitFor(Function() Table("SalesRecord").Contains("ACCOUNT_REF=DROP01")))
            ' The imported file is also removed from IN.
            Assert.False(File.Exists(dropped))
        Finally
            StopWatching()
        End Try
    End Sub

    <Fact>
    Public Sub Translator_SavedInSettings_RunsInINOnceForEachFileOfItsType()
        Dim record As String = Root & "/translated.txt"
        ' The script appends its first argument to the record only when that argument names an
        ' existing file.
        File.WriteAllText(Root & "/translator.sh", "#!/bin/sh" & vbLf & "[ -f ""$1"" ] && echo ""$1"" >> """ & record & """" & vbLf)
        Process.Start("chmod", "+x " & Root & "/translator.sh").WaitForExit()
        SystemSettings.Translator.file_of_type = "*.csv"
        ' _filename_ stands for each file. The record holds bare names such as "a.csv", not paths.
        SystemSettings.Translator.execute = Root & "/translator.sh _filename_"
        SystemSettings.save()
        ' The Translator is emptied before the reload, so its values can only come from the saved
        ' file.
        SystemSettings.Translator = New translateSettingClass
        SystemSettings.LoadSettings(SystemSettings, SystemSettings.Paths.Settings & "\50_XML_API_Settings.xml", SystemSettings.Paths.Settings & "\50_XML_API_mappings.xml", "")
        StartWatching()
        Try
            ' c.txt does not match *.csv and must not start the translator.
            For Each f As String In {"a.csv", "b.csv", "c.txt"}
                File.WriteAllText(InDir & "\" & f, "1,2")
            Next
            Assert.True(WaitFor(Function() File.Exists(record) AndAlso File.ReadAllLines(record).Length >= 2))
            ' After two lines appear, one more second passes so that a repeat run, or a run for
            ' c.txt, would show before the check.
            Threading.Thread.Sleep(1000)
            Dim started() As String = File.ReadAllLines(record)
            Array.Sort(started)
            ' Exactly these two lines, one for each .csv file.
            Assert.Equal({"a.csv", "b.csv"}, started)
        Finally
            StopWatching()
        End Try
    End Sub
End Class
