Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports XMLapi
Imports XMLapi.Globals

''' <summary>
''' The CSV export runs, the upload after them, the Export Settings screen and the XML tag list.
''' The demo company is no demonstration company, so export.exportDataForHour stops at its Pro
''' check (a licence, a message box, the licence page): the runs start behind that check.
''' </summary>
Public Class ExportTests
    Inherits ProgramTestBase

    ''' <summary>
    ''' Prefix of every CSV a run writes, so each table lands in OUT as DEMO01_ followed by the
    ''' table name and ".csv".
    ''' </summary>
    Private ReadOnly Out As String = Root & "\OUT\DEMO01_"

    ''' <summary>
    ''' These formats shape the expected text: 3 decimals turn 2500.5 into 2500.500, a true flag is
    ''' written "Yes", and dates use dd.MM.yyyy.
    ''' </summary>
    Public Sub New()
        With export.settings.general
            .exportFormat_dp = 3 : .exportFormat_True = "Yes" : .exportFormat_False = "No" : .exportFormat_Date = "dd.MM.yyyy"
        End With
    End Sub

    ''' <summary>export.exportDataForHour from behind the Pro check (exportDataClass.vb:65-74) for DEMO01.</summary>
    Private Sub ExportBehindProCheck(exportNo As Long)
        Assert.Equal("Demo Company Ltd", OpenCloseSDKTimer.OpenToolkit("DEMO01", "", ""))
        ' lastOLECode is a private instance field, so reflection sets it to DEMO01 before the
        ' tables are exported.
        GetType(exportDataClass).GetField("lastOLECode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(export, "DEMO01")
        export.settings.exporttables.loadByCode(False)
        Dim ex As New exportSage50
        ' The run's tables are written first, and the "doAllStuffAtEnd" call with no file name
        ' then ends the run.
        export.exportTablesOfCompany(exportNo, "50", ex)
        ex.exportDataForHourAndCode50(exportNo, "doAllStuffAtEnd", "")
    End Sub

    Private Function Csv(table As String) As String
        ' Nothing when the table was not written, so a test can assert that a table is left out.
        Return If(File.Exists(Out & table & ".csv"), File.ReadAllText(Out & table & ".csv"), Nothing)
    End Function

    <Fact>
    Public Sub ExportRun1WritesEachTableWithWhatWasImportedAndTheTransactions()
        ' A customer and a purchase invoice are imported first so that the run's CSVs carry them.
        DropInIN("in.xml", "<Customer><CuCode>NEW001</CuCode><CuName>New, Customer Ltd</CuName><CuCreditLimit>2500.5</CuCreditLimit><CuTermsAgreed>1</CuTermsAgreed></Customer>" &
                 "<TransactionHeader><THTransType>PI</THTransType><THAccCode>SUP001</THAccCode><THCustRef>S-1</THCustRef><TransactionLine><TLDesc>Stuff</TLDesc><TLQty>2</TLQty><TLUnitPrice>20</TLUnitPrice><TLTaxCode>0</TLTaxCode></TransactionLine></TransactionHeader>")
        importFiles.ImportAllFilesInDirectory(True)
        export.settings.exporttables.loadByCode("customer")
        ' The customer export is limited to these four columns, in this order, which the header
        ' assertion checks.
        export.settings.exporttables.currentRec.criteria = New exportTablesClass.exportTableCriteriaRecClass With {.Columns = "CuCode,CuName,CuCreditLimit,CuTermsAgreed"}
        ' product is left unticked, productlevel stays ticked.
        export.settings.general.selectedTableList = export.settings.general.selectedTableList.Replace(",product,", ",")
        ' In run 1, product is left out because it is unticked, and productlevel is not written
        ' because it belongs to run 2.
        ExportBehindProCheck(1)
        For Each t As String In {"currency", "tax", "country", "nominal", "department", "customer", "supplier", "priceLists", "prices", "project", "TransHist", "TransHistLines"}
            Assert.NotNull(Csv(t))
        Next
        Assert.Null(Csv("product"))
        Assert.Null(Csv("productlevel"))
        Assert.StartsWith("""CuCode"",""CuName"",""CuCreditLimit"",""CuTermsAgreed""", Csv("customer"))
        ' The name holds a comma, so it stays inside quotes; 2500.5 is written 2500.500 and terms
        ' agreed 1 is written "Yes".
        Assert.Contains("""NEW001"",""New, Customer Ltd"",2500.500,""Yes""", Csv("customer"))
        Assert.Contains("""ABC001"",""ABC Trading Ltd"",1000.000,", Csv("customer"))
        Assert.Contains("""SUP001"",""Supplies Ltd""", Csv("supplier"))
        Dim th As String = Csv("TransHist")
        Assert.StartsWith("""headerUniqueID"",""TYPE"",""transNumber"",""THAccCode""", th)
        ' The header row carries "N/A" as its transaction number and the date in the dd.MM.yyyy
        ' set in the constructor.
        Assert.Contains("""PI"",""N/A"",""SUP001""," & Today.ToString("dd.MM.yyyy") & ",""S-1"",", th)
        ' Net is 2×20=40 and tax is 0 for tax code 0, so gross is 40.
        Assert.Contains("40.000,0.000,40.000", th)
        Assert.Contains("""Stuff"",40.000,0.000,0", Csv("TransHistLines"))
    End Sub

    <Fact>
    Public Sub ExportRun2WritesProductLevelsButNoTransactions()
        ' Run 2 writes the product levels, with PROD001 holding 10 in stock, but no customers or
        ' transactions.
        ExportBehindProCheck(2)
        Assert.StartsWith("""PrCode"",""PrDescription"",""PrQtyInStock""", Csv("productlevel"))
        Assert.Contains("""PROD001"",""Widget"",10.000", Csv("productlevel"))
        Assert.Null(Csv("customer"))
        Assert.Null(Csv("TransHist"))
    End Sub

    <Fact>
    Public Sub UploadRunsTheProgramSetWithItsParms()
        ' The script writes its first argument to up.txt; the host name is run as the program and
        ' the user name supplies its arguments, so "parm1" reaches the script.
        File.WriteAllText(Root & "/up.sh", "echo ""$1"" > """ & Root & "/up.txt""")
        export.settings.exportToSFTP.HostName = "/bin/sh" : export.settings.exportToSFTP.UserName = Root & "/up.sh parm1"
        Assert.NotEqual(0, export.uploadSFTPFiles(False))
        Assert.Equal("parm1" & vbLf, File.ReadAllText(Root & "/up.txt"))
    End Sub

    <Fact>
    Public Sub CriteriaEqualNotEqualBeginsWithAndIn()
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        Dim ex As New exportSage50
        ' Each case is comparison, value, and "1" when ABC001 must be written. equal ignores case
        ' but needs the whole code, begins with tests only the start, and in needs a whole list
        ' item.
        For Each c As String() In {({"equal", "abc001", "1"}), ({"equal", "ABC", ""}), ({"not equal", "ABC001", ""}), ({"not equal", "X", "1"}),
                                   ({"begins with", "ab", "1"}), ({"begins with", "BC", ""}), ({"in", "X,ABC001", "1"}), ({"in", "ABC", ""})}
            export.settings.exporttables.loadByCode("customer")
            ' ConValueList is the value wrapped in commas and upper-cased, e.g. ",X,ABC001,".
            export.settings.exporttables.currentRec.criteria = New exportTablesClass.exportTableCriteriaRecClass With {.ConField = "CuCode", .Comparison = c(0), .ConValue = c(1), .ConValueList = UCase("," & c(1) & ",")}
            ex.exportDataForHourAndCode50(1, "customer", Out & "customer.csv")
            ' The case's words are the failure message, so a failing case names itself.
            Assert.True(Csv("customer").Contains("ABC001") = (c(2) = "1"), String.Join(" ", c))
        Next
    End Sub

    <Fact>
    Public Sub ExportQuotesAQuoteInTextAndWritesADecimalPointUnderACommaCulture()
        ' The customer mappings for export 1 must read from the settings database before the
        ' import and export run.
        Assert.True(New exportfieldMappingInfoClass().ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", 1))
        DropInIN("in.xml", "<Customer><CuCode>Q001</CuCode><CuName>The ""Best"" Ltd</CuName><CuCreditLimit>2500.5</CuCreditLimit></Customer>")
        importFiles.ImportAllFilesInDirectory(True)
        OpenCloseSDKTimer.OpenToolkit("DEMO01", "", "")
        export.settings.exporttables.loadByCode("customer")
        export.settings.exporttables.currentRec.criteria = New exportTablesClass.exportTableCriteriaRecClass With {.Columns = "CuCode,CuName,CuCreditLimit"}
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes a decimal comma, yet the CSV must still show 2500.500; the Finally puts the
        ' thread's culture back for whatever runs next on it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Call New exportSage50().exportDataForHourAndCode50(1, "customer", Out & "customer.csv")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The quotes in the name are doubled inside the quoted field.
        Assert.Contains("""Q001"",""The """"Best"""" Ltd"",2500.500", Csv("customer"))
    End Sub

    ''' <summary>Purchase transactions keep to the suppliers written, deleted prices stay out, projects take their filter.</summary>
    <Fact>
    Public Sub ExportRun1KeepsToWrittenSuppliersLeavesOutDeletedPricesAndFiltersProjects()
        ' The second price row is marked RECORD_DELETED, so GONE01 must not reach the prices CSV.
        File.WriteAllText(DataFolder & "/DEMO/PriceRecord.txt", "1" & vbTab & "REFERENCE=1" & vbTab & "EXT_REF=ABC001" & vbTab & "STOCK_CODE=PROD001" & vbTab & "TYPE:i=83" & vbLf &
                          "2" & vbTab & "REFERENCE=2" & vbTab & "EXT_REF=ABC001" & vbTab & "STOCK_CODE=GONE01" & vbTab & "TYPE:i=83" & vbTab & "RECORD_DELETED:i=1" & vbLf)
        File.WriteAllText(DataFolder & "/DEMO/Project.txt", "1" & vbTab & "Reference=P1" & vbTab & "Name=One" & vbLf & "2" & vbTab & "Reference=P2" & vbTab & "Name=Two" & vbLf)
        DropInIN("in.xml", "<TransactionHeader><THTransType>PI</THTransType><THAccCode>SUP001</THAccCode><THCustRef>S-1</THCustRef><TransactionLine><TLDesc>Stuff</TLDesc><TLQty>2</TLQty><TLUnitPrice>20</TLUnitPrice><TLTaxCode>0</TLTaxCode></TransactionLine></TransactionHeader>")
        importFiles.ImportAllFilesInDirectory(True)
        export.settings.exporttables.loadByCode("supplier")
        ' Supplier criteria that match no supplier leave SUP001 out of the supplier CSV, and its
        ' purchase invoice out of TransHist as well.
        export.settings.exporttables.currentRec.criteria = New exportTablesClass.exportTableCriteriaRecClass With {.ConField = "SuCode", .Comparison = "equal", .ConValue = "NONE"}
        export.settings.exporttables.loadByCode("project")
        export.settings.exporttables.currentRec.Options = "CF"
        ' The project table gets options "CF" and a filter on P2, so P1 is left out.
        export.settings.exporttables.currentRec.criteria = New exportTablesClass.exportTableCriteriaRecClass With {.ConField = "PjCode", .Comparison = "equal", .ConValue = "P2"}
        ExportBehindProCheck(1)
        Assert.DoesNotContain("SUP001", Csv("supplier"))
        Assert.DoesNotContain("SUP001", Csv("TransHist"))
        Assert.Contains("""ABC001"",""PROD001""", Csv("prices"))
        Assert.DoesNotContain("GONE01", Csv("prices"))
        Assert.Contains("""P2"",""Two""", Csv("project"))
        Assert.DoesNotContain("P1", Csv("project"))
    End Sub

    <Fact>
    Public Sub ExportSettingsScreenSavesItsFileAndCancelReloadsIt()
        Dim f As New frmSettingsExport
        f.Show()
        ' These screen fields are saved as the company codes, CSV folder, date format, upload host
        ' and user name.
        f.txtCompany.Text = "DEMO01" : f.CSVFilePath.Text = Root & "\OUT2" : f.exportFormat_Date.Text = "dd/MM/yyyy"
        f.Host.Text = "/bin/sh" : f.SFTPUserName.Text = "up.sh" : f.InpSFTPonExport.Checked = True
        ' Unticking item 0 removes currency from the table list, so the saved list starts
        ' ",tax,country,".
        f.CheckedListBox1.SetItemChecked(0, False)
        ' Item 5 is the customer table, whose condition the next controls edit.
        f.CheckedListBox1.SelectedIndex = 5
        f.ComboBoxCondition.Text = "CuCode" : f.ComboBoxComparison.Text = "begins with" : f.TextConditionValue.Text = "AB"
        ' The columns are chosen in their dialog, ended with its OK; the screen is usable again.
        WithDialog(Of frmSelectCols)(Sub(c)
                                         ' Only the first two columns are ticked, and they are
                                         ' saved as ",CuCode,CuName,".
                                         For i As Integer = 0 To c.CheckedListBox1.Items.Count - 1 : c.CheckedListBox1.SetItemChecked(i, i < 2) : Next
                                         c.Button3.PerformClick()
                                     End Sub, AddressOf f.ButtonSelectedColumns.PerformClick)
        Assert.True(f.Enabled)
        ' Button3 saves; a fresh settings object then reads the saved file back to check it.
        f.Button3.PerformClick()
        Dim s As New exportSettingsClass
        s.SetSettingsFolderAndName(Root & "\Settings", "50_XML_API_Export_Settings.xml")
        s.load()
        Assert.Equal({"DEMO01", Root & "\OUT2", "dd/MM/yyyy", "/bin/sh", "up.sh"}, {s.general.CompanyCodes, s.general.CSVFilePath, s.general.exportFormat_Date, s.exportToSFTP.HostName, s.exportToSFTP.UserName})
        Assert.True(s.exportToSFTP.enabled)
        Assert.StartsWith(",tax,country,", s.general.selectedTableList)
        Assert.True(s.exporttables.loadByCode("customer"))
        Assert.Equal("begins with AB", s.exporttables.currentRec.criteria.Comparison & " " & s.exporttables.currentRec.criteria.ConValue)
        Assert.Equal(",CuCode,CuName,", s.exporttables.currentRec.criteria.Columns)

        ' A new screen shows the saved condition value again when the customer table is selected.
        f = New frmSettingsExport
        f.Show()
        f.CheckedListBox1.SelectedIndex = 5
        Assert.Equal("AB", f.TextConditionValue.Text)
        f.TextConditionValue.Text = "ZZ"
        ' Editing the text box changes the shared export settings straight away, before anything
        ' is saved.
        Assert.Equal("ZZ", export.settings.exporttables.currentRec.criteria.ConValue)
        ' Button4 cancels and reloads the saved file, so the value goes back from ZZ to AB.
        f.Button4.PerformClick()
        export.settings.exporttables.loadByCode("customer")
        Assert.Equal("AB", export.settings.exporttables.currentRec.criteria.ConValue)
    End Sub

    <Fact>
    Public Sub ExportSettingsCompanyPickKeepsTheFieldOnCancel()
        Dim f As New frmSettingsExport
        f.Show()
        f.txtCompany.Text = "DEMO01"
        ' Button1 opens the company selection, and cancelling it with Button2 leaves the field as
        ' it was.
        WithDialog(Of frmCompanySelection)(Sub(c) c.Button2.PerformClick(), AddressOf f.Button1.PerformClick)
        Assert.Equal("DEMO01", f.txtCompany.Text)
        f.Close()
    End Sub

    ''' <summary>Menu Export XML Tag List: the entities are ticked in its dialog, its message box closed.</summary>
    Private Function TagList() As String
        ' The dialogs are modal, so a timer firing every 100 ms on the UI thread works them while
        ' getTagsToFile waits.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                ' OpenForms is copied with ToList because closing a form changes
                                ' the collection during the loop.
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                    If TypeOf f Is frmExportTags Then
                                        With CType(f, frmExportTags)
                                            ' Only the entity boxes that are visible get ticked,
                                            ' so the entities listed depend on the accounts
                                            ' product set.
                                            For Each c As CheckBox In { .chkCust, .chkSupp, .chkTrans, .chkNom, .chkAdj} : c.Checked = c.Visible : Next
                                            .Button3.PerformClick()
                                        End With
                                    ElseIf f.GetType.Name = "MessageBoxForm" Then
                                        f.Close()
                                    End If
                                Next
                            End Sub
        tm.Start()
        ' The tags are written to XML_Tags.txt under Root, which is read back once the timer has
        ' stopped.
        Call New XMLtagToFile().getTagsToFile()
        tm.Stop()
        Return File.ReadAllText(Root & "\XML_Tags.txt")
    End Function

    <Fact>
    Public Sub TagListIsWrittenFor50AndFor200STD()
        Dim x = XDocument.Parse(TagList())
        Assert.Equal("sage50Data", x.Root.Name.LocalName)
        ' For the desktop accounts, the root is sage50Data and settings is followed by the
        ' customer, supplier, transaction and nominal entities.
        Assert.Equal({"settings", "Customer", "Supplier", "TransactionHeader", "NomHeader"}, x.Root.Elements.Select(Function(e) e.Name.LocalName))
        Assert.NotNull(x.Root.Element("Customer").Element("CuCode"))
        Assert.NotNull(x.Root.Element("TransactionHeader").Element("TransactionLine").Element("TLProduct"))
        ' With the application ID 200STD, the same menu writes a sage200OnlineData root holding
        ' transactions and adjustments.
        settings.AccountsAppID = "200STD"
        x = XDocument.Parse(TagList())
        Assert.Equal("sage200OnlineData", x.Root.Name.LocalName)
        Assert.Equal({"settings", "TransactionHeader", "AdjHeader"}, x.Root.Elements.Select(Function(e) e.Name.LocalName))
        Assert.NotNull(x.Root.Element("AdjHeader").Element("AdjLine").Element("TLLocation"))
    End Sub
End Class
