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

    ''' <summary>
    ''' Adds a company folder named Second holding only its name file; the company list test expects
    ''' it to show after the demo company as DEMO02.
    ''' </summary>
    Private Sub AddSecondCompany()
        Directory.CreateDirectory(DataFolder & "\Second")
        File.WriteAllText(DataFolder & "\Second\company.txt", "Demo Second Ltd")
    End Sub

    <Fact>
    Public Sub CompanyList_ShowsTheDemoAndAnAddedCompanyWithItsOwnCode()
        ' The list is "code=name" pairs joined by ", ", so one company gives a single pair and the
        ' added folder adds the next code, DEMO02.
        Assert.Equal("DEMO01=Demo Company Ltd", acc.GetCompanyCommaListToDisplay())
        AddSecondCompany()
        Assert.Equal("DEMO01=Demo Company Ltd, DEMO02=Demo Second Ltd", acc.GetCompanyCommaListToDisplay())
    End Sub

    <Fact>
    Public Sub CompanyChoice_PicksTheSelectedRowAndCancelKeepsTheValues()
        AddSecondCompany()
        Dim name As String = "", code As String = "", folder As String = ""
        ' The first lambda works the dialog once it is shown, and the second is the call that
        ' shows it; name, code and folder are passed in to be filled.
        WithDialog(Of XMLapi.frmCompanySelection)(Sub(f)
                                                      ' Row 1 is the second company, and Button1 accepts
                                                      ' the choice.
                                                      f.CompanyListView.Items(1).Selected = True
                                                      f.Button1.PerformClick()
                                                  End Sub, Sub() acc.ShowCompanySelection(name, code, folder, False))
        ' The folder comes back joined with the platform separator, even though AddSecondCompany
        ' built it with "\".
        Assert.Equal({"Demo Second Ltd", "DEMO02", DataFolder & Path.DirectorySeparatorChar & "Second"}, {name, code, folder})
        ' Button2 cancels, so the three variables keep what the first pick gave them and code
        ' stays DEMO02.
        WithDialog(Of XMLapi.frmCompanySelection)(Sub(f) f.Button2.PerformClick(), Sub() acc.ShowCompanySelection(name, code, folder, False))
        Assert.Equal("DEMO02", code)
    End Sub

    <Fact>
    Public Sub LogIn_CompanyWithUsersAsksAndOpensWithTheGivenUser()
        ' users.txt holds one user and password per line, tab-separated; the ACCESS.DTA record is
        ' the name padded to 32 characters and then a zero character.
        File.WriteAllText(DataFolder & "\DEMO\users.txt", "MANAGER" & vbTab & "secret" & vbLf)
        File.WriteAllText(DataFolder & "\DEMO\ACCESS.DTA", "MANAGER".PadRight(32) & Chr(0))
        Dim listed As String = ""
        ' OpenToolkit gets no user or password, so it shows the login dialog; the user combo's
        ' items are captured before it is filled in and accepted.
        WithDialog(Of frmSage50CompanyLogIn)(Sub(f)
                                                 listed = String.Join("|", f.txtUser.Items.Cast(Of String))
                                                 f.txtUser.Text = "MANAGER"
                                                 f.txtPassword.Text = "secret"
                                                 f.Button1.PerformClick()
                                             End Sub, Sub() Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")))
        Assert.Equal("MANAGER", listed)
        ' The user typed in the dialog is kept in sysSettings after the company opens.
        Assert.Equal("MANAGER", acc.sysSettings.username)
    End Sub

    <Fact>
    Public Sub LogIn_UsersInTheQueueFileAreMarkedLoggedIn()
        ' Each access record is 48 characters: the name padded to 32, one zero character, then 15
        ' filler characters.
        Dim rec = Function(u As String) u.PadRight(32) & Chr(0) & StrDup(15, Chr(1))
        File.WriteAllText(DataFolder & "\DEMO\ACCESS.DTA", rec("MANAGER") & rec("CLERK"))
        ' A user found in QUEUE.DTA gets "-- Logged In" in the list; every entry ends with "|",
        ' which is why the expected text ends with a separator.
        File.WriteAllText(DataFolder & "\DEMO\QUEUE.DTA", Chr(0) & "MANAGER" & Chr(0))
        Assert.Equal("MANAGER -- Logged In|CLERK|", acc.getUserAndLoggedInList(DataFolder & "\DEMO"))
    End Sub

    <Fact>
    Public Sub OpenClose_OpensByCodeAndClosesWhenIdleOrAsked()
        ' The code may carry the name after a comma, as the company list writes it; the company is
        ' still found by DEMO01.
        Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01, Demo Company Ltd", "", ""))
        Assert.Equal("DEMO01", acc.sysSettings.CompCode)
        ' Five calls to Running leave the company open and the sixth closes it, so the idle limit
        ' lies between five and six calls.
        For i As Integer = 1 To 5
            Running()
        Next
        Assert.Equal("DEMO01", acc.sysSettings.CompCode)
        Running()
        Assert.Equal("", acc.sysSettings.CompCode)
        ' A company closed for being idle opens again by its code, and opening DEMO02 then
        ' switches to the second company.
        Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01", "", ""))
        AddSecondCompany()
        Assert.Equal("Demo Second Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO02", "", ""))
        ' CloseToolkit also clears curDB's company name.
        OpenCloseSDKTimer.CloseToolkit()
        Assert.Equal("", acc.curDB.CompanyList_Name)
    End Sub

    <Fact>
    Public Sub OpenClose_UnknownCodeIsInvalidAndLogsTheCompanies()
        ' An unknown code gives "#INVALID" and logs the valid code=name pairs;
        ' getCompanyNameFromCode gives "" for a code it cannot find.
        Assert.Equal("#INVALID", OpenCloseSDKTimer.OpenToolkit("NOPE01", "", ""))
        Assert.Contains("ERROR Company:NOPE01 is invalid. Values are DEMO01=Demo Company Ltd", File.ReadAllText(LogDirectory & "\Error1.log"))
        Assert.Equal({"Demo Company Ltd", ""}, {acc.getCompanyNameFromCode("DEMO01"), acc.getCompanyNameFromCode("NOPE01")})
    End Sub

    ''' <summary>
    ''' Posts one transaction with one item line through the workspace's TransactionPost object;
    ''' INV_REF becomes "REF" and the type number, e.g. REF1, which the ledger test reads back.
    ''' </summary>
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
        ' Before anything is posted, the customer's ledger has no header rows.
        Using frm As New frmShowLedger(acc.oWS) With {.AccCode = "ABC001", .IsCustomer = True}
            frm.Show()
            frm.QueryData()
            Assert.Equal(0, frm.headersListView.Items.Count)
        End Using
        ' Type 1 is shown as SI and type 6 as PI; the gross amounts are 100+20=120 and 50+10=60.
        Post(1, "ABC001", "4000", 100, 20)
        Post(6, "SUP001", "5000", 50, 10)
        Dim shown As New List(Of String)
        For Each c In {"ABC001", "SUP001"}
            Using frm As New frmShowLedger(acc.oWS) With {.AccCode = c, .IsCustomer = (c = "ABC001")}
                frm.Show()
                frm.QueryData()
                Dim h = frm.headersListView.Items(0)
                ' The columns read are SubItems 1 type, 3 reference and 6 amount, split column 4
                ' nominal, and the aged-debt summary text.
                shown.Add(frm.Text & "|" & h.SubItems(1).Text & "|" & h.SubItems(3).Text & "|" & h.SubItems(6).Text & "|" & frm.splitsListView.Items(0).SubItems(4).Text & "|" & frm.txtSummary.Text)
            End Using
        Next
        ' The balances match the posts, and the available figures are 1000−120=880 and
        ' 1000−60=940; the customer's debt is all current because it is dated today, and the
        ' supplier shows no summary.
        Assert.Equal({"ABC Trading Ltd Bal:120.00 Av:880.00|SI|REF1|120.00|4000|Current: 120.00   30 days: 0.00   60 days: 0.00   90 days: 0.00   120+ days: 0.00   Total: 120.00",
                      "Supplies Ltd Bal:60.00 Av:940.00|PI|REF6|60.00|5000|"}, shown)
    End Sub

    ''' <summary>Writes a table of the demo company, one row a record, its fields separated by "|".</summary>
    Private Sub WriteTable(name As String, ParamArray rows As String())
        ' Each row gets its 1-based record number and a tab, then its fields with "|" turned into
        ' tabs; the third row "Name=Euro" becomes "3", tab, "Name=Euro".
        File.WriteAllLines(DataFolder & "\DEMO\" & name & ".txt", rows.Select(Function(r, i) (i + 1) & vbTab & r.Replace("|", vbTab)))
    End Sub

    ''' <summary>Runs a lookup; a list it shows is answered with its last row. Gives the listed codes and the result.</summary>
    Private Shared Function Lookup(search As Func(Of String)) As String
        ' The list codes are read before the last row is selected and accepted with Button1; the
        ' result has the form "listed=returned".
        Dim listed As String = "", ret As String = ""
        WithDialog(Of frmDisplayList2Col)(Sub(f)
                                              listed = String.Join(",", f.ListViewBox.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                              f.ListViewBox.Items(f.ListViewBox.Items.Count - 1).Selected = True
                                              f.Button1.PerformClick()
                                          End Sub, Sub() ret = search())
        Return listed & "=" & ret
    End Function

    <Fact>
    Public Sub Lookups_ListEveryMatchNotOnlyTheFirstRunOfThem()
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        ' "dollar" matches rows 2 and 4, which are not next to each other, so the list must show
        ' both and picking the last returns 4.
        WriteTable("CurrencyData", "Name=Pound Sterling", "Name=US Dollar", "Name=Euro", "Name=Hong Kong Dollar")
        WriteTable("PriceListRecord", "REFERENCE=RETAIL|NAME=Retail|TYPE:i=80", "REFERENCE=SUP001|NAME=Bought|TYPE:i=85", "REFERENCE=TRADE|NAME=Trade|TYPE:i=80")
        WriteTable("Project", "Reference=A1|Name=First", "Reference=B1|Name=Second", "Reference=A2|Name=Third")
        WriteTable("ProjectResource", "REFERENCE=LAB|NAME=Labour", "REFERENCE=MAT|NAME=Materials", "REFERENCE=LAB2|NAME=Labour hire")
        ' The price list lookup lists the TYPE 80 rows with a "P" prefix, leaves out the TYPE 85
        ' row and returns TRADE without the prefix; "a" matches A1 and A2 but not B1, and "lab"
        ' matches LAB and LAB2 but not MAT; the VAT rows come from the demo company's own table.
        Assert.Equal({"2,4=4", "0,1,5=5", "PRETAIL,PTRADE=TRADE", "A1,A2=A2", "LAB,LAB2=LAB2"},
                     {Lookup(Function() acc.currency.SearchForTyedSoFar(False, "dollar", "")),
                      Lookup(Function() acc.vat.SearchForTyedSoFar(False, "rate", "")),
                      Lookup(Function() acc.stock.priceList.SearchForTyedSoFar(False, "$", "", False, SageLine50stockPriceList.priceListType.priceList)),
                      Lookup(Function() acc.job.SearchForTyedSoFar(False, "a", "")),
                      Lookup(Function() acc.job.resources.SearchForTyedSoFar(False, "lab", ""))})
    End Sub

    <Fact>
    Public Sub DeliveryAddresses_NextNumberFollowsTheAccountsLastAddress()
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        For Each t In {"SalesDeliveryRecord", "PurchaseDeliveryRecord"}
            ' Both delivery tables get the same rows: ABC001 has addresses 1 and 2, ABC002 has 1,
            ' and the reference is the account padded and then a four-digit number.
            WriteTable(t, "REFERENCE=ABC001  0001|ACCOUNT_REF=ABC001|ADDRESS_REF:i=1", "REFERENCE=ABC001  0002|ACCOUNT_REF=ABC001|ADDRESS_REF:i=2", "REFERENCE=ABC002  0001|ACCOUNT_REF=ABC002|ADDRESS_REF:i=1")
        Next
        Dim c As New SageLine50customerDel, s As New SageLine50supplierDel
        ' The next number is the account's highest plus one, 2+1=3 for ABC001, and 1 for an
        ' account with no addresses.
        Assert.Equal({3L, 3L, 1L}, {c.getNextRecord_ADDRESS_REF("ABC001"), s.getNextRecord_ADDRESS_REF("ABC001"), s.getNextRecord_ADDRESS_REF("NEW001")})
        ' And does not short-circuit, so both lookups run and both must find ABC001.
        Assert.True(s.getRecordByKey("ABC001") And c.getRecordByKey("ABC001"))
    End Sub

    <Fact>
    Public Sub NominalExport_WritesControlAccountsAsControl()
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        ' The nominal table definition is loaded before its export runs with the same code.
        export.settings.exporttables.loadByCode("nominal")
        Call New exportSage50().exportDataForHourAndCode50(1, "nominal", Root & "\nominal.csv")
        ' Nominal 1100 is written with the type "Control".
        Assert.Contains("1100,""Debtors Control Account"",""Control""", File.ReadAllText(Root & "\nominal.csv"))
    End Sub

    <Fact>
    Public Sub Definitions_ExportColumnsOfATypeCode()
        Dim m As New exportfieldMappingInfoClass
        ' Export number 1 gives only that export's columns, with CUCODE first and marked as the
        ' SQL primary key.
        m.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", 1, "", "", False)
        Assert.Equal("CUCODE", m.exportFieldMappingInfo.Keys.First)
        ' The lookup by tag name ignores case: "CuCode" finds the CUCODE mapping.
        Assert.Equal("ACCOUNT_REF", m.getSQLNameFromWelneNexName("CuCode"))
        Assert.True(m.exportFieldMappingInfo("CUCODE").SQLPrimaryKey)
        Assert.False(m.exportFieldMappingInfo.ContainsKey("CUMEMO") Or m.exportFieldMappingInfo.ContainsKey("ACCOUNT"))
        ' With −1 in place of 1, the CUMEMO and ACCOUNT definitions that export 1 leaves out are
        ' read as well.
        m.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", -1, "", "", False)
        Assert.True(m.exportFieldMappingInfo.ContainsKey("CUMEMO") And m.exportFieldMappingInfo.ContainsKey("ACCOUNT"))
    End Sub

    <Fact>
    Public Sub Definitions_ExportTableList()
        Dim tables = export.settings.exporttables
        ' loadByCode returns True for a known code and fills currentRec with the table's title,
        ' tag table, tag number and options.
        Assert.True(tables.loadByCode("customer"))
        Assert.Equal({"Customers", "Sage50cust", "1", "CF"}, {tables.currentRec.title, tables.currentRec.LinkToTagsTable, CStr(tables.currentRec.ExportTagNo), tables.currentRec.Options})
        Assert.Equal("currency", tables.exportList.Keys.First)
        ' An unknown code returns False and leaves currentRec as Nothing.
        Assert.False(tables.loadByCode("nope"))
        Assert.Null(tables.currentRec)
    End Sub
End Class
