Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Sage200onlineLib
Imports Xunit
Imports XMLapi
Imports XMLapi.Globals

''' <summary>
''' Online accounts (200STD on the API replacement), the settings and log sync and the ping
''' (stubs/SyncServer), the error mail (a loopback SMTP listener here) and the Notepad stand-in.
''' </summary>
Public Class OnlineAndSyncTests
    Inherits ProgramTestBase

    <Fact>
    Public Sub Online200STD_ListsPicksInSettingsAndOpensTheCompany()
        ' The APIData copy lives under Root, so the base Dispose removes it. The environment
        ' variable points at that copy rather than at the build output.
        CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "APIData"), Root & "/APIData")
        Environment.SetEnvironmentVariable("APICLIENT_DATA_FOLDER", Root & "/APIData")
        ' This replaces the "50" set by the base constructor for this test only.
        settings.AccountsAppID = "200STD"
        sageOnLine = New sage200online
        sageOnLine.initialise(ApplicationName, SystemSettings.Paths.cacheDirectory, SystemSettings.GeneralSetting.cacheXmins, False)
        ' The list is "code=name" pairs joined by ", ", in the order ACME01 then BRIG01.
        Assert.Equal("ACME01=Acme Trading Ltd, BRIG01=Brightwater Supplies", sageOnLine.GetCompanyCommaListToDisplay())

        Dim form As New frmSettings
        form.Show()
        ' The Select button, picking the second company in the dialog.
        WithDialog(Of Sage200onlineLib.frmCompanySelection)(
            Sub(f)
                ' Items(1) is zero-based, so this selects the second row, BRIG01. The Idle handler
                ' in WithDialog answers the dialog while Button1's click has it open.
                f.Controls.OfType(Of ListView).First.Items(1).Selected = True
                f.SelectCompany()
            End Sub, AddressOf form.Button1.PerformClick)
        Assert.True(form.Enabled) ' usable again once the dialog has ended
        form.Close()
        ' After the pick, the field holds "code, name" with a comma. getCompanyName gives the same
        ' two parts separated by a space.
        Assert.Equal("BRIG01, Brightwater Supplies", form.txtCompany.Text)
        Assert.Equal("Brightwater Supplies", OpenCloseSDKTimer.OpenToolkit(form.txtCompany.Text, "", ""))
        Assert.Equal("BRIG01 Brightwater Supplies", sageOnLine.getCompanyName())
        OpenCloseSDKTimer.CloseToolkit()
    End Sub

    <Fact>
    Public Sub Sync_SendsAndFetchesTheSettingsFilesAndLogs_AndPings()
        ' The Finally restores this directory together with the unlock flag, the sync variable and
        ' GardetiaServer, so later tests in the process start as before.
        Dim cwd As String = Environment.CurrentDirectory
        ' SyncServer keeps its files under Root/sync, and its Address reaches the program through
        ' XMLAPI_SYNC_SERVER.
        Using server As New SyncServer.SyncServer(Root & "/sync")
            Environment.SetEnvironmentVariable("XMLAPI_SYNC_SERVER", server.Address)
            Chilkat.Unlock.UnlockedForTests = True
            Try
                ' The two arrays are parallel: index i pairs a settings file with its server type
                ' code. For example, 1 pairs the mappings file with A2XMLMAPPINGS.
                Dim names = {"Settings", "mappings", "SettingsPro"}, types = {"A1XMLSETTINGS", "A2XMLMAPPINGS", "A3XMLSETTINGSPRO"}
                Dim files = names.Select(Function(n) SystemSettings.Paths.Settings & "\50_XML_API_" & n & ".xml").ToArray
                ' The server holds company 123's files here as TYPE.txt, with TYPE.date giving the
                ' time as yyyyMMdd_HH_mm_ss.
                Dim held As String = server.Folder & "/123/"
                Directory.CreateDirectory(held)
                ' The server's settings are from 11:00, the local file's from 13:00: the local one is newer.
                File.WriteAllText(files(0), "<local/>")
                ' This is 13:00 today, against the server's 11:00 today on the .date file below.
                File.SetLastWriteTime(files(0), Today.AddHours(13))
                File.WriteAllText(held & "A1XMLSETTINGS.txt", "<old/>")
                File.WriteAllText(held & "A1XMLSETTINGS.date", Format(Today, "yyyyMMdd") & "_11_00_00")
                ' The server's mappings are newer than the local file; SettingsPro is not on the server.
                File.WriteAllText(held & "A2XMLMAPPINGS.txt", "<mappings1>from server</mappings1>")
                ' A date in 2999 is later than any local write time, so the server's copy wins.
                File.WriteAllText(held & "A2XMLMAPPINGS.date", "29991231_00_00_00")
                File.WriteAllText(files(2), "<pro/>")
                ' These calls write Activity1.log and Error1.log in LogDirectory.
                ' SendLastUpdateAndErrors uploads them as Activity.txt and Errors.txt.
                Status.LogAndRecordActivityMessage("Some activity")
                Status.LogAndRecordErrorMessage("Some error")

                Dim sn As New GardetiaSyncSettings(Root)
                ' The server's dates for product XMLAPI and company 123 are fetched before the
                ' list is built and synced.
                sn.getFileDatesFromServer("XMLAPI", 123)
                For i As Integer = 0 To 2
                    sn.addToSyncList(types(i), files(i))
                Next
                sn.syncAllFilesInList()
                sn.SendLastUpdateAndErrors(LogDirectory)

                ' Three outcomes are checked: the newer local settings went up, the newer server
                ' mappings came down, and SettingsPro, missing on the server, went up.
                Assert.Equal("<local/>", File.ReadAllText(held & "A1XMLSETTINGS.txt"))
                Assert.Equal("<mappings1>from server</mappings1>", File.ReadAllText(files(1)))
                Assert.Equal("<pro/>", File.ReadAllText(held & "A3XMLSETTINGSPRO.txt"))
                Assert.Equal(File.ReadAllText(LogDirectory & "\Activity1.log"), File.ReadAllText(held & "Activity.txt"))
                Assert.Equal(File.ReadAllText(LogDirectory & "\Error1.log"), File.ReadAllText(held & "Errors.txt"))

                GardetiaServer = New norvoTroServer("XMLAPI", Root) With {.Tock_email_company_id = "123", .Tock_email_product_id = "XMLAPI"}
                Tools.Internet.TockServer()
                ' The ping carries the company and product ids as a query string, which the server
                ' records in tock.log.
                Assert.StartsWith("?compid=123&prodid=XMLAPI", File.ReadAllText(server.Folder & "/tock.log"))

                ' The main screen's hourly log upload goes to the licence too.
                GardetiaServer.LicenseNo = "123"
                ' Removing both files makes the tick below the only source of Errors.txt.
                File.Delete(held & "Errors.txt") : File.Delete(held & "Errors.date")
                Status.LogAndRecordErrorMessage("Later error")
                SystemSettings.GeneralSetting.close_between_hour_start = 0 : SystemSettings.GeneralSetting.close_between_hour_end = 0
                ' LastHour is made to differ from the current hour so the tick takes the hourly
                ' path. At 14:05 it becomes 15; at 23:05 it becomes 22, not 24.
                GetType(frmMain).GetField("LastHour", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(MainForm, CLng(If(Hour(Now) = 23, 22, Hour(Now) + 1)))
                ' Timer1_Tick is private, so it is invoked by reflection with no sender.
                GetType(frmMain).GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, {Nothing, EventArgs.Empty})
                Assert.Contains("Later error", File.ReadAllText(held & "Errors.txt"))
            Finally
                Chilkat.Unlock.UnlockedForTests = False
                Environment.SetEnvironmentVariable("XMLAPI_SYNC_SERVER", Nothing)
                Environment.CurrentDirectory = cwd
                GardetiaServer = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ImportError_IsMailedToTheErrorAddress()
        ' Port 0 lets the system pick a free port. The listener is started before the task so the
        ' client's connect cannot come too early.
        Dim smtp As New TcpListener(IPAddress.Loopback, 0)
        smtp.Start()
        ' The dialogue runs on a pool thread while the import on this thread sends the mail.
        Dim mail = Threading.Tasks.Task.Run(Function() ReceiveOneMail(smtp))
        Tools.Mail.SMTPPort = CType(smtp.LocalEndpoint, IPEndPoint).Port
        SystemSettings.GeneralSetting.send_errors = "errors@example.test"
        Try
            DropInIN("bad.xml", "<Bogus/>")
            importFiles.ImportAllFilesInDirectory(True)
        Finally
            ' Restored in Finally, so a failing import does not leave later tests sending to this
            ' closed port.
            Tools.Mail.SMTPPort = 25
            smtp.Stop()
        End Try
        ' Waits up to 10 s for the dialogue to finish before reading the result.
        Assert.True(mail.Wait(10000))
        Assert.Contains("RCPT TO:<errors@example.test>", mail.Result)
        Assert.Contains("Subject: XML eGateway:Error", mail.Result)
        Assert.Contains("Record <Bogus> is not known", mail.Result)
    End Sub

    ''' <summary>The minimal SMTP dialogue for one message; gives all the client sent.</summary>
    Private Shared Function ReceiveOneMail(listener As TcpListener) As String
        ' The greeting is 220, every command gets 250, DATA gets 354 and then a final 250, and
        ' QUIT gets 221. The result holds the commands and data lines, including the lone ".", but
        ' not QUIT.
        Using client = listener.AcceptTcpClient(), r As New StreamReader(client.GetStream), w As New StreamWriter(client.GetStream)
            w.AutoFlush = True
            w.NewLine = vbCrLf
            Dim got As New Text.StringBuilder
            w.WriteLine("220 test")
            Dim line As String = r.ReadLine()
            ' A null line means the client closed the connection, which ends both loops without a
            ' 221.
            Do Until line Is Nothing OrElse line.StartsWith("QUIT")
                got.AppendLine(line)
                If line = "DATA" Then
                    w.WriteLine("354 go on")
                    Do
                        line = r.ReadLine()
                        got.AppendLine(line)
                    Loop Until line Is Nothing OrElse line = "."
                End If
                w.WriteLine("250 ok")
                line = r.ReadLine()
            Loop
            w.WriteLine("221 bye")
            Return got.ToString
        End Using
    End Function

    <Fact>
    Public Sub ErrorLogsMenu_OpensTheLogsInTheNotepadStandIn()
        Dim record As String = Root & "/notepad.txt"
        ' The program found first on PATH appends each file it is given to the file named in
        ' NOTEPAD_LOG.
        Environment.SetEnvironmentVariable("NOTEPAD_LOG", record)
        ' Prepending the folder makes it win over any other notepad on PATH; ":" is the Unix path
        ' separator.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "notepad") & ":" & Environment.GetEnvironmentVariable("PATH"))
        File.WriteAllText(LogDirectory & "\Error2.log", "older")
        ' Error2.log is written by hand as the older log, and this call adds the newer entry. The
        ' menu is expected to open exactly these two files.
        Tools.logs.LogErrorMessage("newer")
        ' Any form other than the main screen that becomes visible is closed, so the click cannot
        ' stay blocked on a dialog.
        WithDialog(Of Form)(Sub(f) If f IsNot MainForm Then f.Close(), AddressOf MainForm.MenuItem5.PerformClick)
        WaitFor(Function() File.Exists(record) AndAlso File.ReadAllLines(record).Length = 2)
        Dim opened() As String = If(File.Exists(record), File.ReadAllLines(record), {})
        Environment.SetEnvironmentVariable("NOTEPAD_LOG", Nothing)
        ' Sorting removes any dependence on the order the two files were opened in. The expected
        ' paths use "/" because that is how the record holds them.
        Array.Sort(opened)
        Assert.Equal({LogDirectory.Replace("\", "/") & "/Error1.log", LogDirectory.Replace("\", "/") & "/Error2.log"}, opened)
    End Sub
End Class
