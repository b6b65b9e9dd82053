Imports System.IO
Imports Xunit
Imports XMLapi
Imports XMLapi.Globals

''' <summary>The start's settings: what System Settings saves, the next start loads.</summary>
Public Class StartTests
    Inherits ProgramTestBase

    <Fact>
    Public Sub Settings_SaveThenLoadGivesBackWhatWasSaved()
        Dim f As String = SystemSettings.Paths.Settings & "\50_XML_API_Settings.xml"
        With SystemSettings
            .GeneralSetting.UserName = "MANAGER"
            .GeneralSetting.Password = "company pw"
            .GeneralSetting.DeleteImportedFiles = True
            .GeneralSetting.close_between_hour_start = 6
            .GeneralSetting.ImportAutomatically = False
            .ImportFromMail.bymail_incoming_server = "localhost"
            .ImportFromMail.bymail_incoming_port = "1143"
            .ImportFromMail.bymail_password = "mail pw"
            .ImportFromMail.bymail_do_every_x_mins = 5
            .ImportFromSFTP.HostName = "127.0.0.1"
            .ImportFromSFTP.Password = "sftp pw"
            .ImportFromSFTP.useSSH = True
            .save()
        End With
        Dim l As New SysSettings
        l.LoadSettings(l, f, SystemSettings.Paths.Settings & "\50_XML_API_mappings.xml", "")
        Assert.Equal({"DEMO01", "MANAGER", "company pw", InDir, "True", "6", "False"},
                     {l.GeneralSetting.CompanyCode, l.GeneralSetting.UserName, l.GeneralSetting.Password, l.GeneralSetting.XMLFilePath,
                      CStr(l.GeneralSetting.DeleteImportedFiles), CStr(l.GeneralSetting.close_between_hour_start), CStr(l.GeneralSetting.ImportAutomatically)})
        Assert.Equal({"localhost", "1143", "mail pw", "5", "127.0.0.1", "sftp pw", "True"},
                     {l.ImportFromMail.bymail_incoming_server, l.ImportFromMail.bymail_incoming_port, l.ImportFromMail.bymail_password,
                      CStr(l.ImportFromMail.bymail_do_every_x_mins), l.ImportFromSFTP.HostName, l.ImportFromSFTP.Password, CStr(l.ImportFromSFTP.useSSH)})
        Dim saved As String = File.ReadAllText(f)
        Assert.False(saved.Contains("company pw") Or saved.Contains("mail pw") Or saved.Contains("sftp pw"))
    End Sub
End Class
