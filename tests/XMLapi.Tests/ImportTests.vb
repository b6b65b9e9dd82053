Imports System.IO
Imports Xunit
Imports XMLapi.Globals

''' <summary>
''' The import into the desktop accounts: an XML file of the template shape put in IN, imported
''' by importFiles.ImportAllFilesInDirectory (True: the Import button, False: auto import), read
''' back from the stand-in company's table files.
''' </summary>
Public Class ImportTests
    Inherits ProgramTestBase

    ''' <summary>Puts the file in IN, runs the Import button's import; True when it went to ImportedXML.</summary>
    Private Function Import(fileName As String, records As String) As Boolean
        ' A file that fails goes to FailedXML, and one deleted after import is not in ImportedXML,
        ' so both give False.
        DropInIN(fileName, records)
        importFiles.ImportAllFilesInDirectory(True)
        Return File.Exists(InDir & "\ImportedXML\" & fileName)
    End Function

    Private Function Failed(fileName As String) As String
        Return File.ReadAllText(InDir & "\FailedXML\" & fileName)
    End Function

    ''' <summary>Asserts that the table has one record with the key field and that it has the fields.</summary>
    Private Sub Rec(tableName As String, key As String, ParamArray fields() As String)
        ' Each line is trimmed and given a trailing tab so the last field is tab-ended too, which
        ' lets every field match only as a whole "name=value"; Single throws unless exactly one
        ' record holds the key.
        Dim r As String = Table(tableName).Split(CChar(vbLf)).Select(Function(l) l.TrimEnd() & vbTab).Single(Function(l) l.Contains(vbTab & key & vbTab))
        For Each f As String In fields
            Assert.Contains(vbTab & f & vbTab, r)
        Next
    End Sub

    ''' <summary>New mapping file rules, read again as the program does when the file changes.</summary>
    Private Sub Rules(ParamArray lines() As String)
        ' The rules go one per line inside a mappings1 root, and readInSettingsAgain makes the
        ' import use them at once.
        File.WriteAllText(SystemSettings.Paths.Settings & "\50_XML_API_mappings.xml", "<mappings1>" & vbLf & String.Join(vbLf, lines) & vbLf & "</mappings1>")
        xmlObj.readInSettingsAgain()
    End Sub

    Private Shared Function Trans(type As String, account As String, Optional more As String = "") As String
        Return "<TransactionHeader><THTransType>" & type & "</THTransType><THAccCode>" & account & "</THAccCode>" & more & "</TransactionHeader>"
    End Function

    Private Shared Function Line(Optional product As String = "", Optional more As String = "") As String
        Return "<TransactionLine>" & If(product = "", "", "<TLProduct>" & product & "</TLProduct>") & more & "</TransactionLine>"
    End Function

    <Fact>
    Public Sub NewCustomerIsAddedAndTheFileMoved()
        ' DropInIN gives the file's path in IN, which must be gone once the import has moved it.
        Dim f As String = DropInIN("cust.xml", "<Customer><CuCode>NEW001</CuCode><CuName>New Customer Ltd</CuName><CuAddress1>1 High St</CuAddress1></Customer>")
        importFiles.ImportAllFilesInDirectory(True)
        Assert.False(File.Exists(f))
        Assert.True(File.Exists(InDir & "\ImportedXML\cust.xml"))
        Assert.Contains("ACCOUNT_REF=NEW001", Table("SalesRecord"))
        Assert.Contains("New Customer Ltd", Table("SalesRecord"))
    End Sub

    <Fact>
    Public Sub ExistingCustomerIsUpdatedKeepingWhatTheFileLeavesOut()
        ' The update names no customer name, so NAME keeps ABC Trading Ltd while the address and
        ' credit limit are replaced; ":n" marks a number field.
        Assert.True(Import("upd.xml", "<Customer><CuCode>ABC001</CuCode><CuAddress1>2 Low St</CuAddress1><CuCreditLimit>2500</CuCreditLimit></Customer>"))
        Rec("SalesRecord", "ACCOUNT_REF=ABC001", "NAME=ABC Trading Ltd", "ADDRESS_1=2 Low St", "CREDIT_LIMIT:n=2500")
    End Sub

    <Fact>
    Public Sub SuppliersAreAddedAndUpdated()
        ' One file both adds SUP900 and updates SUP001, whose name stays as it was.
        Assert.True(Import("supp.xml", "<Supplier><SuCode>SUP900</SuCode><SuName>Supplier 900</SuName></Supplier><Supplier><SuCode>SUP001</SuCode><SuTelephone>0123</SuTelephone></Supplier>"))
        Rec("PurchaseRecord", "ACCOUNT_REF=SUP900", "NAME=Supplier 900")
        Rec("PurchaseRecord", "ACCOUNT_REF=SUP001", "NAME=Supplies Ltd", "TELEPHONE=0123")
    End Sub

    <Fact>
    Public Sub ProductIsAdded()
        Assert.True(Import("prod.xml", "<Product><PrCode>NEWPROD</PrCode><PrDescription>New thing</PrDescription><PrSalesPrice>9.5</PrSalesPrice><PrNomCode>4000</PrNomCode></Product>"))
        Rec("StockRecord", "STOCK_CODE=NEWPROD", "DESCRIPTION=New thing", "SALES_PRICE:n=9.5", "NOMINAL_CODE=4000")
    End Sub

    <Fact>
    Public Sub ProjectIsAdded()
        Assert.True(Import("proj.xml", "<Project><PjCode>PRJ1</PjCode><PjName>Project one</PjName><PjCustomer>ABC001</PjCustomer></Project>"))
        Rec("Project", "Reference=PRJ1", "Name=Project one", "CUSTOMER_REF=ABC001")
    End Sub

    <Fact>
    Public Sub SalesAndPurchaseInvoicesAndCreditsArePosted()
        ' The first line takes its price of 10 from PROD001, discount 1 a unit gives 3, net
        ' 3×10−3=27 and tax 27×20%=5.4; the service line with no product has quantity 1 and tax
        ' code 0; the Fee line's manual tax of 3 is used as given.
        Assert.True(Import("inv.xml",
            Trans("SI", "ABC001", "<THTransDate>2025-11-01</THTransDate><THCustRef>INV-77</THCustRef>" & Line("PROD001", "<TLQty>3</TLQty><TLDiscValue>1</TLDiscValue>") &
                Line(, "<TLDesc>Service</TLDesc><TLUnitPrice>50</TLUnitPrice><TLNomCode>4000</TLNomCode><TLTaxCode>0</TLTaxCode>") &
                Line(, "<TLDesc>Fee</TLDesc><TLQty>2</TLQty><TLUnitPrice>10</TLUnitPrice><TLTaxManTotAmount>3</TLTaxManTotAmount>")) &
            Trans("SC", "ABC001", Line("PROD001")) &
            Trans("PI", "SUP001", "<THCustRef>S-1</THCustRef>" & Line(, "<TLDesc>Stuff</TLDesc><TLQty>2</TLQty><TLUnitPrice>20</TLUnitPrice>")) &
            Trans("PC", "SUP001", Line(, "<TLDesc>Back</TLDesc><TLUnitPrice>5</TLUnitPrice>"))))
        Rec("InvoiceRecord", "CUST_ORDER_NUMBER=INV-77", "INVOICE_DATE:d=2025-11-01", "INVOICE_TYPE_CODE:i=0")
        ' The sales credit is invoice number 2 with type code 2, where the invoice has type code
        ' 0.
        Rec("InvoiceRecord", "INVOICE_NUMBER:i=2", "INVOICE_TYPE_CODE:i=2")
        Rec("InvoiceItem", "QTY_ORDER:n=3", "STOCK_CODE=PROD001", "UNIT_PRICE:n=10", "NET_AMOUNT:n=27", "TAX_AMOUNT:n=5.4", "TAX_CODE:i=1", "DISCOUNT_AMOUNT:n=3", "SERVICE_FLAG:i=0")
        Rec("InvoiceItem", "DESCRIPTION=Service", "UNIT_PRICE:n=50", "NET_AMOUNT:n=50", "TAX_AMOUNT:n=0", "TAX_CODE:i=0", "SERVICE_FLAG:i=1")
        Rec("InvoiceItem", "DESCRIPTION=Fee", "NET_AMOUNT:n=20", "TAX_AMOUNT:n=3")
        Rec("SplitData", "DETAILS=Stuff", "NOMINAL_CODE=5000")
        ' The PI is 2×20=40 net with 8 tax on its default code, posted as type 6 to nominal 5000;
        ' the PC, type 7, is 5 net and 1 tax.
        Rec("HeaderData", "INV_REF=S-1", "TYPE:i=6", "ACCOUNT_REF=SUP001", "Net_Amount:n=40", "Tax_Amount:n=8")
        Rec("HeaderData", "TYPE:i=7", "Net_Amount:n=5", "Tax_Amount:n=1")
        ' The supplier balance is (40+8)−(5+1)=42.
        Rec("PurchaseRecord", "ACCOUNT_REF=SUP001", "BALANCE:n=42")
    End Sub

    <Fact>
    Public Sub SystemExchangeRateIsTheAccountCurrencys()
        ' The rule's name is spelt as the program reads it; with it on, an invoice takes the rate
        ' of the account's currency.
        Rules("SW_UseSystemExhangeRate=1")
        File.AppendAllText(DataFolder & "\DEMO\CurrencyData.txt", "2" & vbTab & "Name=Euro" & vbTab & "CODE=EUR" & vbTab & "EXCHANGE_RATE:n=1.25" & vbLf)
        ' The test expects CURRENCY 1 to resolve to the Euro row appended above, whose 1.25 rate
        ' goes onto the invoice.
        File.AppendAllText(DataFolder & "\DEMO\SalesRecord.txt", "2" & vbTab & "ACCOUNT_REF=EUR001" & vbTab & "NAME=Euro Ltd" & vbTab & "CURRENCY:i=1" & vbTab & "DEF_NOM_CODE=4000" & vbLf)
        Assert.True(Import("eur.xml", Trans("SI", "EUR001", Line(, "<TLDesc>A</TLDesc><TLUnitPrice>10</TLUnitPrice>"))))
        Rec("InvoiceRecord", "ACCOUNT_REF=EUR001", "CURRENCY:i=1", "FOREIGN_RATE:n=1.25")
    End Sub

    <Fact>
    Public Sub SalesAndPurchaseOrdersArePosted()
        ' SOR is saved as order type 0 and SQU as type 1; with no price given, PROD001's 10 gives
        ' 2×10=20, and the purchase order gives 4×6=24.
        Assert.True(Import("ord.xml", Trans("SOR", "ABC001", Line("PROD001", "<TLQty>2</TLQty>")) & Trans("SQU", "ABC001", Line("PROD001")) &
            Trans("POR", "SUP001", Line("PROD001", "<TLQty>4</TLQty><TLUnitPrice>6</TLUnitPrice>"))))
        Rec("SOPRecord", "ORDER_TYPE:i=0", "ACCOUNT_REF=ABC001")
        Rec("SOPRecord", "ORDER_TYPE:i=1", "ACCOUNT_REF=ABC001")
        Rec("SOPItem", "QTY_ORDER:n=2", "STOCK_CODE=PROD001", "UNIT_PRICE:n=10", "NET_AMOUNT:n=20")
        Rec("POPRecord", "ACCOUNT_REF=SUP001")
        Rec("POPItem", "QTY_ORDER:n=4", "UNIT_PRICE:n=6", "NET_AMOUNT:n=24")
    End Sub

    <Fact>
    Public Sub ReceiptsAndPaymentsArePostedAndAllocated()
        ' The rule posts invoices to the ledger, so the receipt below can be allocated against
        ' one.
        Rules("SW_UpdateLedgerOnInvoices=1")
        ' The invoice is 10+2×50=110 net and 22 tax, 132 in all; the receipt of 50 pays line A's
        ' 12 in full and 38 of line B, leaving 132−50=82.
        Assert.True(Import("rec.xml", Trans("SI", "ABC001", "<THCustRef>INV-9</THCustRef>" & Line(, "<TLDesc>A</TLDesc><TLUnitPrice>10</TLUnitPrice>") &
                Line(, "<TLDesc>B</TLDesc><TLQty>2</TLQty><TLUnitPrice>50</TLUnitPrice>")) &
            Trans("SR", "ABC001", "<THCustRef>INV-9</THCustRef><THPayAmt>50</THPayAmt><THPayNom>1200</THPayNom>") &
            Trans("SA", "ABC001", "<THPayAmt>5</THPayAmt><THPayType>SA</THPayType><THPayNom>1200</THPayNom>") &
            Trans("BP", "SUP001", "<THPayNom>1200</THPayNom>" & Line(, "<TLDesc>Charge</TLDesc><TLUnitPrice>3</TLUnitPrice><TLNomCode>5000</TLNomCode><TLTaxCode>0</TLTaxCode>"))))
        Rec("HeaderData", "INV_REF=INV-9", "Amount_Paid:n=50")
        Assert.Contains("AMOUNT:n=12", Table("UsageData"))
        Assert.Contains("AMOUNT:n=38", Table("UsageData"))
        Assert.Contains("Allocated SR3 50.00 leaving 82.00 outstanding", File.ReadAllText(InDir & "\logs\Activity1.log"))
        ' The SA is posted as a type 4 payment on account of 5 to bank 1200, and the customer's
        ' balance becomes 132−50−5=77.
        Rec("HeaderData", "TYPE:i=4", "ACCOUNT_REF=ABC001", "BANK_CODE=1200", "Net_Amount:n=5")
        Rec("SalesRecord", "ACCOUNT_REF=ABC001", "BALANCE:n=77")
        ' The bank payment is posted as type 11, splitting 3 to nominal 5000.
        Rec("SplitData", "TYPE:i=11", "NOMINAL_CODE=5000", "NET_AMOUNT:n=3")
    End Sub

    <Fact>
    Public Sub NominalJournalIsPostedAsDebitsAndCredits()
        ' A positive line is posted as a debit, type 15, and a negative line as a credit, type 16,
        ' with its amount shown as 100.
        Assert.True(Import("nom.xml", "<NomHeader><THTransDate>2025-11-03</THTransDate><THTranRef>J1</THTranRef>" &
            "<NomLine><TLNomCode>4000</TLNomCode><TLNetAmount>100</TLNetAmount><TLDetails>d</TLDetails></NomLine>" &
            "<NomLine><TLNomCode>5000</TLNomCode><TLNetAmount>-100</TLNetAmount><TLDetails>c</TLDetails></NomLine></NomHeader>"))
        Rec("HeaderData", "INV_REF=J1", "TYPE:i=15", "DATE:d=2025-11-03")
        Rec("SplitData", "TYPE:i=15", "NOMINAL_CODE=4000", "NET_AMOUNT:n=100")
        Rec("SplitData", "TYPE:i=16", "NOMINAL_CODE=5000", "NET_AMOUNT:n=100")
    End Sub

    <Fact>
    Public Sub UnbalancedJournalFailsAndPostsNothing()
        ' Debits of 10 against credits of 5 do not balance, so the whole journal fails and
        ' HeaderData stays empty.
        Assert.False(Import("nom.xml", "<NomHeader><NomLine><TLNomCode>4000</TLNomCode><TLNetAmount>10</TLNetAmount></NomLine><NomLine><TLNomCode>5000</TLNomCode><TLNetAmount>-5</TLNetAmount></NomLine></NomHeader>"))
        Assert.Contains("does not balance", Failed("nom.xml"))
        Assert.Equal("", Table("HeaderData"))
    End Sub

    <Fact>
    Public Sub StockAdjustmentsInAndOutMoveTheStock()
        ' AI adds 5 and AO takes 3, so the stock of 10 becomes 12; the in-move records type 1 with
        ' PROD001's cost of 6 and price of 10, and the out-move records type 2.
        Assert.True(Import("adj.xml", "<MoveHeader><THAdjType>AI</THAdjType><THTranRef>ADJ1</THTranRef><MoveLine><TLProduct>PROD001</TLProduct><TLQty>5</TLQty></MoveLine></MoveHeader>" &
            "<MoveHeader><THAdjType>AO</THAdjType><MoveLine><TLProduct>PROD001</TLProduct><TLQty>3</TLQty></MoveLine></MoveHeader>"))
        Rec("StockRecord", "STOCK_CODE=PROD001", "QTY_IN_STOCK:n=12")
        Rec("StockTran", "Reference=ADJ1", "Type:i=1", "Quantity:n=5", "COST_PRICE:n=6", "SALES_PRICE:n=10")
        Rec("StockTran", "Type:i=2", "Quantity:n=3")
        ' An unknown adjustment type fails the file, and the error names the MoveHeader record.
        Assert.False(Import("bad.xml", "<MoveHeader><THAdjType>XX</THAdjType><MoveLine><TLProduct>PROD001</TLProduct><TLQty>1</TLQty></MoveLine></MoveHeader>"))
        Assert.Contains("At position:MoveHeader : ImportXMLRecord", Failed("bad.xml"))
    End Sub

    <Fact>
    Public Sub MappingRulesAreApplied()
        ' A commented line and a list given twice do not stop the rules after them.
        Rules("LISTCOUNTRYCODE, listPair(""UK,GB"")", "/ /CUNAME=Commented", "LISTCOUNTRYCODE, listPair(""UK,GB,Eire,IE"")",
              "CUNAME=FullName, onlyOnCreate", "CUCREDITLIMIT, listPairRequired(""Big,5000,Small,100"")", "CUDEFNOMCODE, default(""5000"")")
        ' The country table needs GB and IE for the mapped codes to post.
        File.AppendAllText(DataFolder & "\DEMO\CountryCodeData.txt", "1" & vbTab & "COUNTRY_CODE=GB" & vbTab & "COUNTRY_NAME=UK" & vbLf & "2" & vbTab & "COUNTRY_CODE=IE" & vbTab & "COUNTRY_NAME=Ireland" & vbLf)
        Assert.True(Import("map.xml", "<Customer><CuCode>NEW5</CuCode><FullName>Five Ltd</FullName><CuCreditLimit>Big</CuCreditLimit><CuCountryCode>UK</CuCountryCode></Customer>" &
            "<Customer><CuCode>ABC001</CuCode><FullName>Renamed</FullName><CuCreditLimit>Small</CuCreditLimit><CuCountryCode>Eire</CuCountryCode></Customer>"))
        ' NEW5 is created with its name mapped from FullName, UK as GB, Big as 5000, and the
        ' default nominal 5000.
        Rec("SalesRecord", "ACCOUNT_REF=NEW5", "NAME=Five Ltd", "COUNTRY_CODE=GB", "CREDIT_LIMIT:n=5000", "DEF_NOM_CODE=5000")
        ' ABC001 keeps its name because the mapping works only on create, keeps its nominal 4000,
        ' and takes IE for Eire from the second list and 100 for Small.
        Rec("SalesRecord", "ACCOUNT_REF=ABC001", "NAME=ABC Trading Ltd", "COUNTRY_CODE=IE", "CREDIT_LIMIT:n=100", "DEF_NOM_CODE=4000")
        ' listPairRequired fails a value that is not in its list instead of passing it through.
        Assert.False(Import("bad.xml", "<Customer><CuCode>NEW6</CuCode><CuCreditLimit>Huge</CuCreditLimit></Customer>"))
        Assert.Contains("CuCreditLimit value 'Huge' is not in its conversion list", Failed("bad.xml"))
    End Sub

    <Fact>
    Public Sub FileWithAnErrorGoesToFailedXMLWithItsErrorsAndStopsThere()
        ' NEW1 is added, the SI for the unknown account XYZ fails, and the import stops there, so
        ' NEW2 and any invoice are never written.
        Assert.False(Import("bad.xml", "<Customer><CuCode>NEW1</CuCode></Customer>" & Trans("SI", "XYZ", Line("PROD001")) & "<Customer><CuCode>NEW2</CuCode></Customer>"))
        Assert.False(File.Exists(InDir & "\bad.xml"))
        ' The failed copy keeps the root element with an importInfo comment after it, which
        ' carries the errors.
        Assert.Contains("<sage50Data>" & vbCrLf & "<!--importInfo", Failed("bad.xml"))
        Assert.Contains("Cannot find Customer code 'XYZ'", Failed("bad.xml"))
        Assert.Contains("Cannot find Customer code 'XYZ'", File.ReadAllText(InDir & "\logs\Error1.log"))
        Assert.Contains("ACCOUNT_REF=NEW1", Table("SalesRecord"))
        Assert.DoesNotContain("ACCOUNT_REF=NEW2", Table("SalesRecord"))
        Assert.Equal("", Table("InvoiceRecord"))
    End Sub

    <Fact>
    Public Sub MalformedWrongRootAndUnknownRecordFilesFailAndTheNextFileImports()
        ' a.xml never closes its root, b.xml has another root, and c.xml holds an unknown record
        ' before its customer; each fails while d.xml still imports.
        File.WriteAllText(InDir & "\a.xml", "<sage50Data><Customer><CuCode>Z1</CuCode></Customer>")
        File.WriteAllText(InDir & "\b.xml", "<sage200Data><Customer><CuCode>Z2</CuCode></Customer></sage200Data>")
        DropInIN("c.xml", "<Foo/><Customer><CuCode>Z3</CuCode></Customer>")
        Assert.True(Import("d.xml", "<Customer><CuCode>NEW7</CuCode></Customer>"))
        For Each n As String In {"a", "b", "c"}
            Assert.True(File.Exists(InDir & "\FailedXML\" & n & ".xml"))
        Next
        ' None of Z1, Z2 or Z3 is added, not even Z3, which follows the unknown record.
        Assert.DoesNotContain("ACCOUNT_REF=Z", Table("SalesRecord"))
        Assert.Contains("ACCOUNT_REF=NEW7", Table("SalesRecord"))
    End Sub

    <Fact>
    Public Sub FileNamesItsOwnCompany()
        ' The configured company code matches nothing, so the import can only post by the company
        ' folder the file names in its settings.
        SystemSettings.GeneralSetting.CompanyCode = "NONE"
        Assert.True(Import("co.xml", "<settings><companyCode>" & Path.Combine(DataFolder, "DEMO") & "</companyCode></settings><Customer><CuCode>NEW3</CuCode></Customer>"))
        Assert.Contains("ACCOUNT_REF=NEW3", Table("SalesRecord"))
    End Sub

    <Fact>
    Public Sub DeleteImportedFilesDeletesAGoodFile()
        SystemSettings.GeneralSetting.DeleteImportedFiles = True
        ' Import returns False here because the file is deleted rather than moved to ImportedXML,
        ' yet its customer is still added.
        Assert.False(Import("del.xml", "<Customer><CuCode>NEW8</CuCode></Customer>"))
        Assert.False(File.Exists(InDir & "\del.xml"))
        Assert.Contains("ACCOUNT_REF=NEW8", Table("SalesRecord"))
    End Sub

    <Fact>
    Public Sub ConfirmationFilePerPostedTransactionWhenSet()
        SystemSettings.GeneralSetting.ImportedConformation = True
        Assert.True(Import("conf.xml", Trans("SI", "ABC001", "<THCustRef>R1</THCustRef><THOrderNo>O1</THOrderNo>" & Line("PROD001")) & Trans("SOR", "ABC001", Line("PROD001"))))
        ' Each posted transaction gets a file named by its type and number; SI1 starts with the
        ' account, number, customer reference and order number.
        Assert.StartsWith("ABC001|1|R1|O1|", File.ReadAllText(InDir & "\ImportedConformation\SI1.txt"))
        Assert.True(File.Exists(InDir & "\ImportedConformation\SOR1.txt"))
    End Sub

    <Fact>
    Public Sub InhibitFlagStopsAutoImportUntilDeleted()
        Dim f As String = DropInIN("inh.xml", "<Customer><CuCode>NEW4</CuCode></Customer>")
        ' While inhibit.flg is in Inhibit, the auto import (False) leaves the file in IN; once the
        ' flag is deleted, the next auto import takes it.
        File.WriteAllText(InDir & "\Inhibit\inhibit.flg", "")
        importFiles.ImportAllFilesInDirectory(False)
        Assert.True(File.Exists(f))
        File.Delete(InDir & "\Inhibit\inhibit.flg")
        importFiles.ImportAllFilesInDirectory(False)
        Assert.True(File.Exists(InDir & "\ImportedXML\inh.xml"))
        Assert.Contains("ACCOUNT_REF=NEW4", Table("SalesRecord"))
    End Sub
End Class
