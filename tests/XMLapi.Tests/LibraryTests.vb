Imports System.IO
Imports System.Windows.Forms
Imports Sage200onlineLib
Imports Xunit
Imports Fin = Sage200onlineLib.SageLine200transactionFinancial
Imports Ord = Sage200onlineLib.SageLine200transactionOrders

''' <summary>
''' The library's jobs as a caller uses them, against the replacement client on a copy of the
''' example data (see LibraryTestBase).
''' </summary>
Public Class LibraryTests
    Inherits LibraryTestBase

    ''' <summary>
    ''' Reads curDB on every access, so after ChangeOrOpenCompany the posting object belongs to
    ''' whichever company is now open.
    ''' </summary>
    Private ReadOnly Property posting As Fin
        Get
            Return acc.curDB.transactions.financial
        End Get
    End Property

    ''' <summary>
    ''' Builds a balanced invoice: goods 100 plus tax 20, with one nominal line of 100 to 4000/SAL
    ''' matching the goods and one tax line (id 1) matching both amounts. The default due of
    ''' 1/1/1900 is treated as "no due date given": the invoice tests then see the date taken from
    ''' customer terms, or null on a credit note.
    ''' </summary>
    Private Function SalesInvoice(customerId As Long, Optional due As Date = #1/1/1900#) As Fin.HeaderSalesInvoice
        Return New Fin.HeaderSalesInvoice With {.customer_id = customerId, .transaction_date = #3/1/2024#, .due_date = due,
            .reference = "INV-1", .document_goods_value = 100, .document_tax_value = 20,
            .nominal_analysis_items = {New Fin.invoices_nominal_analysis_items With {.code = "4000", .department = "SAL", .value = 100}},
            .tax_analysis_items = {New Fin.invoices_tax_analysis_items With {.id = 1, .goods_amount = 100, .tax_amount = 20}}}
    End Function

    ''' <summary>
    ''' Always for customer 1, dated 5 March 2024. The bank is found by its nominal code 1200, which
    ''' PostSalesReceiptAndPayment expects to resolve to bank_id 1. The cheque value and the
    ''' customer cheque value are both set to the same amount.
    ''' </summary>
    Private Function Receipt(value As Double) As Fin.HeaderSalesPaymentOrRecipt
        Return New Fin.HeaderSalesPaymentOrRecipt With {.customer_id = 1, .transaction_date = #3/5/2024#, .reference = "R-1",
            .bank_id = acc.curDB.gl.lookup.bankAccount.GetIDByCode("1200"), .cheque_value = value, .customer_cheque_value = value}
    End Function

    <Fact>
    Public Sub Companies_ListGivesCodesAndNames()
        ' Each company appears as code=name, the entries are separated by a comma and a space, and
        ' the order follows the example data's site list.
        Assert.Equal("ACME01=Acme Trading Ltd, BRIG01=Brightwater Supplies", acc.GetCompanyCommaListToDisplay())
    End Sub

    <Fact>
    Public Sub Companies_PickInSelectionDialog()
        ' Picks the second row and confirms, as the user would, once the dialog is up.
        Dim name As String = "", code As String = "", site As String = "", ok As Boolean
        ' The first lambda acts on the form once it is showing, and the second makes the blocking
        ' call that shows it. ShowCompanySelection fills name, code and site through ByRef
        ' arguments, so the captured locals hold the result after the dialog closes.
        ProgramTestBase.WithDialog(Of Sage200onlineLib.frmCompanySelection)(Sub(frm)
                                                                                 Dim list = frm.Controls.OfType(Of ListView).First
                                                                                 ' Row 1 is the second company, BRIG01. The guard
                                                                                 ' leaves nothing selected if the list is shorter, so
                                                                                 ' the assertions below fail instead of an index
                                                                                 ' error being thrown inside the dialog.
                                                                                 If list.Items.Count > 1 Then list.Items(1).Selected = True
                                                                                 frm.SelectCompany()
                                                                             End Sub, Sub() ok = acc.ShowCompanySelection(name, code, site))
        Assert.True(ok)
        Assert.Equal({"Brightwater Supplies", "BRIG01", "site2"}, {name, code, site})
    End Sub

    <Fact>
    Public Sub Companies_SwitchingBackReadsThatCompanysData()
        Assert.True(acc.curDB.customer.getRecByCode("ABC001"))
        ' The code is given in lower case, so company codes are matched without regard to case.
        Assert.True(acc.ChangeOrOpenCompany("brig01", False))
        Assert.Equal("BRIG01 Brightwater Supplies", acc.getCompanyName())
        Assert.True(acc.curDB.customer.getRecByCode("HAR001"))
        Assert.True(acc.ChangeOrOpenCompany("ACME01", False))
        ' Switching back must read ACME01's customers again rather than keep BRIG01's; Baker Foods
        ' only exists in ACME01's data.
        Assert.True(acc.curDB.customer.getRecByCode("BAK001"), acc.getLastErrorMessage())
        Assert.Equal("Baker Foods", acc.curDB.customer.rec.name)
    End Sub

    <Fact>
    Public Sub Companies_OpenFailsWhenTheSiteListCannotBeRead()
        ' ACME01 was already opened by the fixture, but BRIG01 was not, so opening it needs the
        ' site list at the data folder's root. Deleting that file makes the open fail.
        File.Delete(Path.Combine(DataFolder, "sites.json"))
        Assert.False(acc.ChangeOrOpenCompany("BRIG01", False))
        Assert.StartsWith("Could not get company list", acc.getLastErrorMessage())
    End Sub

    <Fact>
    Public Sub Companies_CloseDropsOpenedCompanies()
        Dim opened = acc.curDB
        ' Once everything is closed, reopening the same code must build a new company object,
        ' which NotSame checks by reference.
        acc.CloseDatabaseALL()
        Assert.True(acc.ChangeOrOpenCompany("ACME01", False))
        Assert.NotSame(opened, acc.curDB)
    End Sub

    <Fact>
    Public Sub Companies_UnknownCodeGivesLastError()
        Assert.False(acc.ChangeOrOpenCompany("NOPE01", False))
        Assert.Equal("Could not find Company Code:NOPE01", acc.getLastErrorMessage())
    End Sub

    <Fact>
    Public Sub Accounts_CustomerSupplierProductByCodeIdShortNameAndSearch()
        With acc.curDB.customer
            Assert.True(.getRecByCode("ABC001")) : Assert.Equal("Abbey Books Ltd", .rec.name)
            ' IDs are passed as strings. Customer 2 is BAK001, which the invoice-terms test relies
            ' on.
            Assert.True(.getRecByID("2")) : Assert.Equal("BAK001", .rec.reference)
            Assert.True(.getRecByShortName("CORNER")) : Assert.Equal(3L, .rec.id)
            Assert.False(.getRecByCode("NONE01"))
            ' Matching ignores case. With True the result is "code, name"; without it (as in the
            ' supplier search) only the code comes back, and "swift" matches on the supplier's
            ' name, not its code.
            Assert.Equal("COR001, Corner Stores", .SearchForTyedSoFar("cor", True))
        End With
        With acc.curDB.supplier
            Assert.True(.getRecByCode("SUP002")) : Assert.Equal("Office Direct", .rec.name)
            Assert.True(.getRecByID("3")) : Assert.Equal("TRN001", .rec.reference)
            Assert.True(.getRecByShortName("PAPER")) : Assert.Equal(1L, .rec.id)
            Assert.Equal("TRN001", .SearchForTyedSoFar("swift"))
        End With
        With acc.curDB.stock
            Assert.True(.getRecByCode("GAD001")) : Assert.Equal("Gadget", .rec.name)
            Assert.True(.getRecByID("3")) : Assert.Equal("SRV001", .rec.code)
            Assert.Equal("WID001, Widget", .SearchForTyedSoFar("wid", True))
        End With
    End Sub

    <Fact>
    Public Sub NominalCodes_ActivePostingOnly_ReadAgainFromDiskCache()
        With acc.curDB.gl
            ' 4000 reports to profit and loss, while the bank code 1200 falls under other.
            Assert.Equal(SageLine200gl.NominalType.PL, .getRecByCode("4000").account_report_typeEnum)
            Assert.Equal(SageLine200gl.NominalType.other, .getRecByCode("1200").account_report_typeEnum)
            Assert.False(.validate("9999"))
            ' Cache files are named as company code, _v1_, then collection name, inside the folder
            ' given to initialise.
            Assert.True(File.Exists(Path.Combine(CacheFolder, "ACME01_v1_nominal_codes.json")))
            ' With the server's copy gone, a fresh read can only come from the cache file.
            File.Delete(Path.Combine(DataFolder, "site1", "1", "nominal_codes.json"))
            ' ResetAllCache only drops what is held in memory. The cache file is still inside its
            ' 60-minute life, so "Purchases" is read from disk even though the server copy is
            ' gone.
            .ResetAllCache()
            Assert.Equal("Purchases", .getNameByCode("5000"))
        End With
    End Sub

    <Fact>
    Public Sub ListLookups_ByCodeIdAndName()
        With acc.curDB
            ' Each lookup gets a value by code, by ID or by name, and nested lookups hang off gl,
            ' lookup and stock for the current company.
            Assert.Equal(2L, .gl.lookup.department.GetIDByCode("SAL"))
            Assert.Equal("HO, Head office", .gl.lookup.costCentre.GetCodeAndNameByID(1))
            Assert.Equal("87654321", .gl.lookup.bankAccount.getRecByCode("1210").account_no)
            Assert.Equal(20.0, .lookup.vat.getRecByCode("1").tax_rate)
            Assert.Equal(1.17, .lookup.currency.getRecByCode("EUR").core_currency_rate)
            Assert.Equal("France", .lookup.country_codes.getNameByCode("FR"))
            Assert.Equal("DE, Germany", .lookup.country_codes.SearchForTyedSoFar("germ", True))
            Assert.Equal(2L, .stock.lookup.warehouse.GetIDByCode("Overflow"))
        End With
    End Sub

    <Fact>
    Public Sub ListLookups_CacheFileExpiresByWriteTime_CodeSearchListsEveryMatch()
        Dim countries As String = Path.Combine(DataFolder, "site1", "1", "country_codes.json")
        With acc.curDB.lookup.country_codes
            Assert.Equal("France", .getNameByCode("FR"))
            ' The cache file was written two hours ago (the fixture keeps it 60 minutes) and read just now.
            Dim cache As String = Path.Combine(CacheFolder, "ACME01_v1_country_codes.json")
            ' Setting the access time to now while the write time is two hours back shows that
            ' expiry is judged by write time: a cache read just now still counts as stale.
            File.SetLastWriteTime(cache, Now.AddHours(-2))
            File.SetLastAccessTime(cache, Now)
            ' Replaces the server copy with FR renamed, and with FR placed between GB and GR, so
            ' that the two G codes are not adjacent.
            File.WriteAllText(countries, "[{""id"":1,""code"":""GB"",""name"":""United Kingdom""},{""id"":2,""code"":""FR"",""name"":""French Republic""},{""id"":3,""code"":""GR"",""name"":""Greece""}]")
            .ResetAllCache()
            ' The cache has expired, so this read goes back to the replaced server file and picks
            ' up the new name.
            Assert.Equal("French Republic", .getNameByCode("FR"))
            ' GB and GR both start with G but are not next to each other: the list shows both.
            .Search_AllowNameSearch = False
            Dim found As String = ""
            ProgramTestBase.WithDialog(Of frmDisplayList3Col)(Sub(frm)
                                                                  Dim list = frm.Controls.OfType(Of ListView).First
                                                                  ' More than one code matches "G", so the search
                                                                  ' shows a list instead of returning at once. Picking
                                                                  ' the last row must give GR, which proves GR was
                                                                  ' listed along with GB.
                                                                  list.Items(list.Items.Count - 1).Selected = True
                                                                  frm.Selected()
                                                              End Sub, Sub() found = acc.curDB.lookup.country_codes.SearchForTyedSoFar("G", True))
            Assert.Equal("GR, Greece", found)
        End With
    End Sub

    <Fact>
    Public Sub Department_SavePostsNewThenPutsChange()
        Dim dept = acc.curDB.gl.lookup.department
        Assert.Equal("Sales", dept.getNameByCode("SAL"))
        ' Saving without an id creates a new department. It becomes the third stored row, and the
        ' server gives it id 3.
        Assert.True(dept.save(New SageLine200department.jsonDepartment With {.code = "WEB", .name = "Web shop"}))
        Assert.Equal(3L, Stored("departments")(2).Value(Of Long)("id"))
        ' Saving with id 3 changes that same row in place rather than adding a fourth.
        Assert.True(dept.save(New SageLine200department.jsonDepartment With {.id = 3, .code = "WEB", .name = "Online shop"}))
        Dim row = Stored("departments")(2)
        Assert.Equal({"WEB", "Online shop"}, {row.Value(Of String)("code"), row.Value(Of String)("name")})
        ' save dropped the cache file, so a fresh read sees the saved department.
        dept.ResetAllCache()
        ' The saved department is found only because save removed the cache file; otherwise the
        ' reset would reload the cached list without WEB.
        Assert.Equal(3L, dept.GetIDByCode("WEB"))
    End Sub

    <Fact>
    Public Sub ContactsAndDeliveryAddresses_FollowTheCustomer()
        With acc.curDB.customer
            Assert.True(.getRecByCode("ABC001"))
            ' Contact 2 belongs to ABC001. Contact 3 is not one of ABC001's, so the lookup returns
            ' #INVALID instead of failing.
            Assert.Equal("2, Raj Patel", .customer_contacts.GetCodeAndNameByID(2))
            Assert.Equal("#INVALID", .customer_contacts.GetCodeAndNameByID(3))
            Assert.Equal("Shop front", .customer_delivery_addresses.GetNameByID(3))
            Assert.True(.getRecByCode("BAK001"))
            ' After moving to BAK001, the same ID 3 now resolves among BAK001's contacts, so these
            ' lists follow the current customer record.
            Assert.Equal("Tom Baker", .customer_contacts.GetNameByID(3))
            Assert.Equal("Bakery", .customer_delivery_addresses.GetNameByID(2))
        End With
    End Sub

    <Fact>
    Public Sub StockLevelAndCustomerPrice()
        Dim inStock, free, price As Double
        With acc.curDB
            ' Before any customer or product is looked up.
            Assert.False(.stock.lookup.getCustomerStockPrice(acc, "ABC001", "WID001", 1, price))
            Assert.False(.stock.lookup.getStockLevel(acc, "WID001", "Main", inStock, free))
            Assert.True(.customer.getRecByCode("ABC001"))
            Assert.False(.stock.lookup.getCustomerStockPrice(acc, "ABC001", "WID001", 1, price))
            ' Loading only the customer is not enough; the last error names the missing stock
            ' record.
            Assert.Equal("Stock not set before calling getCustomerStockPrice", acc.getLastErrorMessage())
            Assert.True(.stock.getRecByCode("WID001"))
            Assert.True(.stock.lookup.getStockLevel(acc, "WID001", "Main", inStock, free))
            ' For WID001 in the Main warehouse, 50 are in stock and 38 are free.
            Assert.Equal({50.0, 38.0}, {inStock, free})
            Assert.True(.customer.getRecByCode("ABC001"))
            Assert.True(.stock.lookup.getCustomerStockPrice(acc, "ABC001", "WID001", 1, price))
            ' The same product is priced per customer: 9.5 for ABC001 here, and 12.0 for BAK001
            ' below.
            Assert.Equal(9.5, price)
            Assert.True(.customer.getRecByCode("BAK001"))
            Assert.True(.stock.lookup.getCustomerStockPrice(acc, "BAK001", "WID001", 1, price))
            Assert.Equal(12.0, price)
        End With
    End Sub

    <Fact>
    Public Sub StockSettings_ReadAgainAfterReset()
        Dim f As String = Path.Combine(DataFolder, "site1", "1", "stock_settings.json")
        File.WriteAllText(f, "[{""id"":1,""use_multiple_locations"":false}]")
        With acc.curDB.stock.stock_settings
            ' The first read takes the settings from the file written above and keeps them.
            Assert.False(.use_multiple_locations)
            File.WriteAllText(f, "[{""id"":1,""use_multiple_locations"":true}]")
            acc.ResetAllCache()
            ' A library-wide ResetAllCache is needed before the changed file is read; without it
            ' the flag would stay false.
            Assert.True(.use_multiple_locations)
        End With
    End Sub

    <Fact>
    Public Sub PostSalesInvoiceAndCredit()
        Assert.True(acc.curDB.customer.getRecByCode("ABC001"))
        Dim urn As String = ""
        ' A type of SI posts a sales invoice. The returned urn is the type prefix followed by
        ' lastURNposted, and the explicit due date of 15 April is stored as given.
        Assert.True(posting.postSI_SC(acc, "SI", SalesInvoice(1, #4/15/2024#), urn), urn)
        Assert.Equal("SI" & posting.lastURNposted, urn)
        Dim si = Stored("sales_invoices")(0)
        Assert.Equal(posting.lastURNposted, si.Value(Of Long)("urn"))
        Assert.Equal(#4/15/2024#, si.Value(Of Date)("due_date"))
        Assert.Equal("4000", si("nominal_analysis_items")(0).Value(Of String)("code"))
        Assert.Equal(20.0, si("tax_analysis_items")(0).Value(Of Double)("tax_amount"))
        ' A type of SC goes to sales credit notes. Left at its default, the due date is stored as
        ' null here rather than worked out from terms.
        Assert.True(posting.postSI_SC(acc, "SC", SalesInvoice(1), urn), urn)
        Dim sc = Stored("sales_credit_notes")(0)
        Assert.Equal("SC" & sc.Value(Of Long)("urn"), urn)
        Assert.Equal(100.0, sc.Value(Of Double)("document_goods_value"))
        Assert.Null(sc("due_date"))
    End Sub

    <Fact>
    Public Sub PostSalesInvoice_DueDateFromCustomerTerms()
        Assert.True(acc.curDB.customer.getRecByCode("BAK001"))
        Assert.True(posting.postSI_SC(acc, "SI", SalesInvoice(2), ""))
        ' Customer 2 is BAK001, and its terms give a due date of 15 March: 14 days after the 1
        ' March transaction date.
        Assert.Equal(#3/15/2024#, Stored("sales_invoices")(0).Value(Of Date)("due_date"))
    End Sub

    <Fact>
    Public Sub PostPurchaseInvoiceAndCredit()
        Assert.True(acc.curDB.supplier.getRecByCode("SUP001"))
        Dim settings As New Fin.supplierExtraSettings
        Dim urn As String = ""
        Dim pi As New Fin.HeaderPurchseInvoice With {.supplier_id = acc.curDB.supplier.rec.id, .reference = "P-77", .document_goods_value = 50,
            .nominal_analysis_items = {New Fin.invoices_nominal_analysis_items With {.code = "5000", .value = 50}}}
        ' The supplier settings are left at their defaults. The due date is then Today plus
        ' settings.paydays, because the invoice carries no transaction date.
        Assert.True(posting.postPI_PC(acc, "PI", pi, urn, settings), urn)
        Dim doc = Stored("purchase_invoices")(0)
        Assert.Equal("PI" & doc.Value(Of Long)("urn"), urn)
        Assert.Equal({"1", "P-77", "5000"}, {doc.Value(Of String)("supplier_id"), doc.Value(Of String)("reference"), doc("nominal_analysis_items")(0).Value(Of String)("code")})
        Assert.Equal(Today.AddDays(settings.paydays), doc.Value(Of Date)("due_date"))
        ' A credit note needs only the supplier and the reference to post.
        Assert.True(posting.postPI_PC(acc, "PC", New Fin.HeaderPurchseInvoice With {.supplier_id = 1, .reference = "PC-1"}, urn, settings), urn)
        Assert.Equal("PC-1", Stored("purchase_credit_notes")(0).Value(Of String)("reference"))
        Assert.Equal("PC" & posting.lastURNposted, urn)
    End Sub

    <Fact>
    Public Sub PostSalesReceiptAndPayment()
        Assert.True(acc.curDB.customer.getRecByCode("ABC001"))
        Dim urn As String = ""
        ' SR goes to sales_receipts and SA to sales_payments; each urn is the prefix followed by
        ' the stored urn.
        Assert.True(posting.postSR_SA(acc, "SR", Receipt(120), urn), urn)
        Dim sr = Stored("sales_receipts")(0)
        Assert.Equal("SR" & sr.Value(Of Long)("urn"), urn)
        Assert.Equal({1.0, 120.0}, {sr.Value(Of Double)("bank_id"), sr.Value(Of Double)("cheque_value")})
        Assert.True(posting.postSR_SA(acc, "SA", Receipt(30), urn), urn)
        Assert.Equal("SA" & posting.lastURNposted, urn)
        Assert.Equal(30.0, Stored("sales_payments")(0).Value(Of Double)("cheque_value"))
    End Sub

    <Fact>
    Public Sub AllocateReceiptAgainstInvoice()
        Assert.True(acc.curDB.customer.getRecByCode("ABC001"))
        Assert.True(posting.postSI_SC(acc, "SI", SalesInvoice(1), ""))
        ' lastURNposted is overwritten by the next post, so the invoice's URN must be captured
        ' before the receipt is posted.
        Dim invoiceUrn As Long = posting.lastURNposted
        Assert.True(posting.postSR_SA(acc, "SR", Receipt(120), ""))
        ' The arguments are the date, the invoice URN, the receipt URN and the amount. The result
        ' is the allocation's URN, or Nothing on failure, with the reason in getLastErrorMessage.
        Dim result = posting.allocatebyURN(acc, #3/10/2024#, invoiceUrn, posting.lastURNposted, 120)
        Assert.True(result IsNot Nothing, acc.getLastErrorMessage())
        Dim alloc = Stored("sales_allocations")(0)
        Assert.Equal(alloc.Value(Of String)("urn"), CStr(result))
        ' The lines name the posted transactions (invoice 1, receipt 2) and net to zero.
        Dim lines = alloc("allocation_lines")
        Assert.Equal({1.0, 120.0, 2.0, -120.0}, {lines(0).Value(Of Double)("posted_tran_id"), lines(0).Value(Of Double)("value_to_allocate"),
                                                 lines(1).Value(Of Double)("posted_tran_id"), lines(1).Value(Of Double)("value_to_allocate")})
    End Sub

    <Fact>
    Public Sub PostAndAllocate_TextEscapedAndPointDecimalsUnderCommaCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' German formatting uses a comma as the decimal separator. The stored JSON must still
        ' carry 20.5 and -60.5 as numbers.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(acc.curDB.customer.getRecByCode("ABC001"))
            Dim inv = SalesInvoice(1)
            ' Quotes, a backslash and a CR/LF must survive the posting unchanged, which needs
            ' proper JSON string escaping.
            inv.reference = "Job ""7"" C:\in" & vbCrLf & "part 2"
            inv.document_tax_value = 20.5
            Assert.True(posting.postSI_SC(acc, "SI", inv, ""), acc.getLastErrorMessage())
            Dim si = Stored("sales_invoices")(0)
            Assert.Equal(inv.reference, si.Value(Of String)("reference"))
            Assert.Equal(20.5, si.Value(Of Double)("document_tax_value"))
            Dim invoiceUrn As Long = posting.lastURNposted
            Assert.True(posting.postSR_SA(acc, "SR", Receipt(60.5), ""))
            Assert.True(posting.allocatebyURN(acc, #3/10/2024#, invoiceUrn, posting.lastURNposted, 60.5) IsNot Nothing, acc.getLastErrorMessage())
            Assert.Equal(-60.5, Stored("sales_allocations")(0)("allocation_lines")(1).Value(Of Double)("value_to_allocate"))
        Finally
            ' Restores the thread's culture even if an assertion fails, so later tests on the same
            ' thread format numbers as before.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PostSalesOrder()
        ' One standard line of 2 at 9.5 (19 in total) and one comment line carrying only a
        ' description.
        Dim order As New Ord.sop_orders With {.Customer_id = 1, .lines = {
            New Ord.sop_order_lines With {.line_type = Ord.order_return_line_types.Standard, .product_id = 1, .warehouse_id = 1, .tax_code_id = 1,
                                          .line_quantity = 2, .selling_unit_price = 9.5, .line_total_value = 19},
            New Ord.sop_order_lines With {.line_type = Ord.order_return_line_types.Comment, .description = "Deliver by noon"}}}
        Dim docNo As String = ""
        Assert.True(acc.curDB.transactions.order.postSO(acc, "SO", order, docNo), docNo)
        Dim doc = Stored("sop_orders")(0)
        Assert.Equal("SO" & doc.Value(Of String)("document_no"), docNo)
        Assert.Equal(19.0, doc("lines")(0).Value(Of Double)("line_total_value"))
        ' The comment line, second in the array, is expected to be stored with line_number 1.
        Assert.Equal({"1", "Deliver by noon"}, {doc("lines")(1).Value(Of String)("line_number"), doc("lines")(1).Value(Of String)("description")})
    End Sub

    <Fact>
    Public Sub PostPurchaseOrder()
        ' Supplier 2, with 10 units at 4 for a line total of 40; the supplier's part reference
        ' should be stored on the line.
        Dim order As New Ord.pop_orders With {.supplier_id = 2, .lines = {
            New Ord.pop_order_lines With {.line_type = Ord.order_return_line_types.Standard, .product_id = 2, .warehouse_id = 1, .tax_code_id = 1,
                                          .line_quantity = 10, .unit_buying_price = 4, .line_total_value = 40, .supplier_part_ref = "G-10"}}}
        Dim docNo As String = ""
        Assert.True(acc.curDB.transactions.order.postPO(acc, "PO", order, docNo), docNo)
        Dim doc = Stored("pop_orders")(0)
        Assert.Equal("PO" & doc.Value(Of String)("document_no"), docNo)
        Assert.Equal(2L, doc.Value(Of Long)("supplier_id"))
        Assert.Equal("G-10", doc("lines")(0).Value(Of String)("supplier_part_ref"))
        Assert.Equal(40.0, doc("lines")(0).Value(Of Double)("line_total_value"))
    End Sub
End Class
