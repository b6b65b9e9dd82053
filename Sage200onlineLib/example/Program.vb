' Typical use of the library, run against the replacement API client on a copy of APIData:
' list and open a company, look records up, post a sales invoice and a sales order, close.
Imports System.IO
Imports Sage200onlineLib
Imports Fin = Sage200onlineLib.SageLine200transactionFinancial
Imports Ord = Sage200onlineLib.SageLine200transactionOrders

Module Program
    Sub Main()
        ' The client reads and writes the folder named by APICLIENT_DATA_FOLDER: a fresh copy, so
        ' the shipped example data stay unchanged.
        Dim shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "APIData")
        ' The "N" format gives 32 hex digits with no hyphens, so each run copies into its own new
        ' folder under the temp path.
        Dim data As String = Path.Combine(Path.GetTempPath(), "Sage200onlineExample_" & Guid.NewGuid.ToString("N"))
        For Each f As String In Directory.GetFiles(shipped, "*", SearchOption.AllDirectories)
            ' Cutting off the source root keeps the relative path with its leading separator, e.g.
            ' shipped\x\y.json becomes data & "\x\y.json".
            Dim target As String = data & f.Substring(shipped.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            ' File.Copy without overwrite throws if the target exists, which the fresh folder
            ' rules out.
            File.Copy(f, target)
        Next
        ' Set for this process before any library call, so the client works on the copy.
        Environment.SetEnvironmentVariable("APICLIENT_DATA_FOLDER", data)

        Dim acc As New sage200online
        acc.initialise("Example", Path.Combine(data, "cache"), 60, False)
        Console.WriteLine("Companies: " & acc.GetCompanyCommaListToDisplay())
        ' On failure the run stops before any lookup and prints the library's last error text.
        If Not acc.ChangeOrOpenCompany("ACME01", False) Then
            Console.WriteLine("Cannot open: " & acc.getLastErrorMessage())
            Return
        End If
        Console.WriteLine("Opened " & acc.getCompanyName())

        Dim db As sage200CompaniesClass = acc.curDB
        db.settings.baseCurrencyCode = "GBP"
        ' Each getRecByCode fills rec with the first match, and the next line prints from that
        ' rec.
        db.customer.getRecByCode("ABC001")
        Console.WriteLine("Customer: " & db.customer.rec.reference & " " & db.customer.rec.name & ", pays in " & db.customer.rec.payment_terms_in_days & " days")
        db.supplier.getRecByCode("SUP001")
        Console.WriteLine("Supplier: " & db.supplier.rec.reference & " " & db.supplier.rec.name)
        db.stock.getRecByCode("WID001")
        Console.WriteLine("Product: " & db.stock.rec.code & " " & db.stock.rec.name)
        Console.WriteLine("Nominal 4000: " & db.gl.getNameByCode("4000"))
        Dim tax As SageLine200vat.tax_codes = db.lookup.vat.getRecByCode("1")
        Console.WriteLine("Tax code 1: " & tax.name & " " & tax.tax_rate & "%")

        ' The figures agree: the nominal item (100) equals the goods value, and the tax item
        ' repeats goods 100 and tax 20.
        Dim inv As New Fin.HeaderSalesInvoice With {.customer_id = db.customer.rec.id, .reference = "INV-1001",
            .document_goods_value = 100, .document_tax_value = 20,
            .nominal_analysis_items = {New Fin.invoices_nominal_analysis_items With {.code = "4000", .department = "SAL", .narrative = "Widgets", .value = 100}},
            .tax_analysis_items = {New Fin.invoices_tax_analysis_items With {.id = tax.id, .goods_amount = 100, .tax_amount = 20}}}
        Dim urn As String = ""
        ' postSI_SC fills urn by reference, and both branches print it.
        If db.transactions.financial.postSI_SC(acc, "SI", inv, urn) Then
            ' The dates are not set above, so the printed values come from the post call or stay
            ' at their defaults.
            Console.WriteLine("Posted sales invoice " & urn & " dated " & inv.transaction_date.ToString("yyyy-MM-dd") & ", due " & inv.due_date.ToString("yyyy-MM-dd"))
        Else
            Console.WriteLine("Sales invoice failed: " & urn)
        End If

        ' line_total_value is 2 x 9.5 = 19, and line_tax_value 3.8 is 20% of 19.
        Dim order As New Ord.sop_orders With {.Customer_id = db.customer.rec.id, .lines = {New Ord.sop_order_lines With {
            .line_type = Ord.order_return_line_types.Standard, .product_id = db.stock.rec.id,
            .warehouse_id = db.stock.lookup.warehouse.GetIDByCode("Main"), .tax_code_id = tax.id,
            .line_quantity = 2, .selling_unit_price = 9.5, .line_total_value = 19, .line_tax_value = 3.8}}}
        Dim docNo As String = ""
        If db.transactions.order.postSO(acc, "SO", order, docNo) Then
            Console.WriteLine("Posted sales order " & docNo & " for 2 x " & db.stock.rec.code)
        Else
            Console.WriteLine("Sales order failed: " & docNo)
        End If

        ' Runs only after both posts; the copied folder is left in place for inspection.
        acc.CloseDatabaseALL()
        Console.WriteLine("Posted records are in " & data)
    End Sub
End Module
