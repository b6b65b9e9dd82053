''' <summary>
''' Products: validate and GetRecord read one StockRecord into rec, which the transaction imports
''' then read. The categories and price lists hang off it.
''' </summary>
Public Class SageLine50stock
    Private ows As Object
    Public category As SageLine50stockCategory
    Public priceList As SageLine50stockPriceList
    Public rec As New SageLine50stockRec

    Public Sub New(ByRef w As Object)
        ows = w
        category = New SageLine50stockCategory(w)
        priceList = New SageLine50stockPriceList(w)
    End Sub

    Public Sub ResetAllCache()
        category.ResetAllCache()
        priceList.ResetAllCache()
        rec = New SageLine50stockRec
    End Sub

    ''' <summary>
    ''' True when the product exists and is not deleted; rec then holds it.
    ''' </summary>
    Public Function validate(ByVal StockCode As String, ByRef DataErrorText As String, Optional ByVal AccountCode As String = "", Optional ByVal IsCustomer As Boolean = True) As Boolean
        validate = GetRecord(StockCode, AccountCode, IsCustomer, 0, False)
        If Not validate Then DataErrorText = "Product code '" & StockCode & "' is invalid."
    End Function

    ''' <summary>
    ''' Reads the product into rec; rec is emptied first, so after a failure it holds no product.
    ''' TLUnitPrice is the sales price: the company's price lists hold no prices here. Qty and
    ''' the last flag are taken for the callers' sake and not used.
    ''' </summary>
    Public Function GetRecord(ByVal StockCode As String, ByVal AccountCode As String, ByVal IsCustomer As Boolean, Optional ByVal Qty As Double = 0, Optional ByVal flag As Boolean = False) As Boolean
        rec = New SageLine50stockRec
        If StockCode = "" Then Return False
        Dim o As Object = ows.CreateObject("StockRecord")
        o.Fields.Item("STOCK_CODE").Value = StockCode
        If Not o.Find(False) Then Return False
        If SageLine50ledgerAccount.FieldOr(o, "DELETED_FLAG", 0) <> 0 Then Return False
        Dim f = Function(n As String, d As Object) SageLine50ledgerAccount.FieldOr(o, n, d)
        With rec
            .stkCode = o.Fields.Item("STOCK_CODE").Value
            .Desc = f("DESCRIPTION", "")
            .glSales = f("NOMINAL_CODE", "")
            .glPurchase = f("PURCHASE_NOMINAL_CODE", "")
            .QtyInStock = f("QTY_IN_STOCK", 0)
            .QtyAllocated = f("QTY_ALLOCATED", 0)
            .QtyFree = .QtyInStock - .QtyAllocated
            .SalesPrice = f("SALES_PRICE", 0)
            .AvgCost = f("COST_PRICE", f("LAST_PURCHASE_PRICE", 0))
            .DefaultTaxCode = f("TAX_CODE", 1)
            .UnitOfSale = f("UNIT_OF_SALE", "")
            .DefaultDepartment = f("DEPT_NUMBER", 0)
            .TLUnitPrice = .SalesPrice
            .CalcPriceAccountCode = AccountCode
            .CalcPriceIsCustomer = IsCustomer
        End With
        o = Nothing
        Return True
    End Function
End Class
