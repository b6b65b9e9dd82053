Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports XMLapi.Globals

''' <summary>
''' The desktop accounts ("50") jobs through the program's own classes on the stand-in's demo company,
''' and the field definitions the export reads.
''' </summary>
Public Class DesktopAccountsTests
    Inherits ProgramTestBase

    Private Sub AddSecondCompany()
        Directory.CreateDirectory(DataFolder & "\Second")
        File.WriteAllText(DataFolder & "\Second\company.txt", "Demo Second Ltd")
    End Sub

    <Fact>
    Public Sub CompanyList_ShowsTheDemoAndAnAddedCompanyWithItsOwnCode()
        Assert.Equal("DEMO01=Demo Company Ltd", acc.GetCompanyCommaListToDisplay())
        AddSecondCompany()
        Assert.Equal("DEMO01=Demo Company Ltd, DEMO02=Demo Second Ltd", acc.GetCompanyCommaListToDisplay())
    End Sub

    <Fact>
    Public Sub CompanyChoice_PicksTheSelectedRowAndCancelKeepsTheValues()
        AddSecondCompany()
        Dim name As String = "", code As String = "", folder As String = ""
        WithDialog(Of XMLapi.frmCompanySelection)(Sub(f)
                                                      f.CompanyListView.Items(1).Selected = True
                                                      f.Button1.PerformClick()
                                                  End Sub, Sub() acc.ShowCompanySelection(name, code, folder, False))
        Assert.Equal({"Demo Second Ltd", "DEMO02", DataFolder & Path.DirectorySeparatorChar & "Second"}, {name, code, folder})
        WithDialog(Of XMLapi.frmCompanySelection)(Sub(f) f.Button2.PerformClick(), Sub() acc.ShowCompanySelection(name, code, folder, False))
        Assert.Equal("DEMO02", code)
    End Sub

    <Fact>
    Public Sub LogIn_CompanyWithUsersAsksAndOpensWithTheGivenUser()
        File.WriteAllText(DataFolder & "\DEMO\users.txt", "MANAGER" & vbTab & "secret" & vbLf)
        File.WriteAllText(DataFolder & "\DEMO\ACCESS.DTA", "MANAGER".PadRight(32) & Chr(0))
        Dim listed As String = ""
        WithDialog(Of frmSage50CompanyLogIn)(Sub(f)
                                                 listed = String.Join("|", f.txtUser.Items.Cast(Of String))
                                                 f.txtUser.Text = "MANAGER"
                                                 f.txtPassword.Text = "secret"
                                                 f.Button1.PerformClick()
                                             End Sub, Sub() Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")))
        Assert.Equal("MANAGER", listed)
        Assert.Equal("MANAGER", acc.sysSettings.username)
    End Sub

    <Fact>
    Public Sub OpenClose_OpensByCodeAndClosesWhenIdleOrAsked()
        Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01, Demo Company Ltd", "", ""))
        Assert.Equal("DEMO01", acc.sysSettings.CompCode)
        For i As Integer = 1 To 5
            Running()
        Next
        Assert.Equal("DEMO01", acc.sysSettings.CompCode)
        Running()
        Assert.Equal("", acc.sysSettings.CompCode)
        Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01", "", ""))
        OpenCloseSDKTimer.CloseToolkit()
        Assert.Equal("", acc.curDB.CompanyList_Name)
    End Sub

    <Fact>
    Public Sub OpenClose_UnknownCodeIsInvalidAndLogsTheCompanies()
        Assert.Equal("#INVALID", OpenCloseSDKTimer.OpenToolkit("NOPE01", "", ""))
        Assert.Contains("ERROR Company:NOPE01 is invalid. Values are DEMO01=Demo Company Ltd", File.ReadAllText(LogDirectory & "\Error1.log"))
    End Sub

    Private Sub Post(type As Integer, account As String, nominal As String, net As Double, tax As Double)
        Dim p = acc.oWS.CreateObject("TransactionPost")
        p.Header.Item("TYPE").Value = type
        p.Header.Item("ACCOUNT_REF").Value = account
        p.Header.Item("DATE").Value = Today
        p.Header.Item("INV_REF").Value = "REF" & type
        p.Header.Item("DETAILS").Value = "Goods"
        Dim line = p.Items.Add()
        line.Fields.Item("NOMINAL_CODE").Value = nominal
        line.Fields.Item("DETAILS").Value = "Goods"
        line.Fields.Item("NET_AMOUNT").Value = net
        line.Fields.Item("TAX_AMOUNT").Value = tax
        Assert.True(p.Update())
    End Sub

    <Fact>
    Public Sub Ledger_ShowsACustomersAndASuppliersTransactionsAndAgedDebt()
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        Post(1, "ABC001", "4000", 100, 20)
        Post(6, "SUP001", "5000", 50, 10)
        Dim shown As New List(Of String)
        For Each c In {"ABC001", "SUP001"}
            Using frm As New frmShowLedger(acc.oWS) With {.AccCode = c, .IsCustomer = (c = "ABC001")}
                frm.Show()
                frm.QueryData()
                Dim h = frm.headersListView.Items(0)
                shown.Add(frm.Text & "|" & h.SubItems(1).Text & "|" & h.SubItems(3).Text & "|" & h.SubItems(6).Text & "|" & frm.splitsListView.Items(0).SubItems(4).Text & "|" & frm.txtSummary.Text)
            End Using
        Next
        Assert.Equal({"ABC Trading Ltd Bal:120.00 Av:880.00|SI|REF1|120.00|4000|Current: 120.00   30 days: 0.00   60 days: 0.00   90 days: 0.00   120+ days: 0.00   Total: 120.00",
                      "Supplies Ltd Bal:60.00 Av:940.00|PI|REF6|60.00|5000|"}, shown)
    End Sub

    <Fact>
    Public Sub Definitions_ExportColumnsOfATypeCode()
        Dim m As New exportfieldMappingInfoClass
        m.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", 1, "", "", False)
        Assert.Equal("CUCODE", m.exportFieldMappingInfo.Keys.First)
        Assert.Equal("ACCOUNT_REF", m.getSQLNameFromWelneNexName("CuCode"))
        Assert.True(m.exportFieldMappingInfo("CUCODE").SQLPrimaryKey)
        Assert.False(m.exportFieldMappingInfo.ContainsKey("CUMEMO") Or m.exportFieldMappingInfo.ContainsKey("ACCOUNT"))
        m.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", -1, "", "", False)
        Assert.True(m.exportFieldMappingInfo.ContainsKey("CUMEMO") And m.exportFieldMappingInfo.ContainsKey("ACCOUNT"))
    End Sub

    <Fact>
    Public Sub Definitions_ExportTableList()
        Dim tables = export.settings.exporttables
        Assert.True(tables.loadByCode("customer"))
        Assert.Equal({"Customers", "Sage50cust", "1", "CF"}, {tables.currentRec.title, tables.currentRec.LinkToTagsTable, CStr(tables.currentRec.ExportTagNo), tables.currentRec.Options})
        Assert.Equal("currency", tables.exportList.Keys.First)
        Assert.False(tables.loadByCode("nope"))
        Assert.Null(tables.currentRec)
    End Sub
End Class
