' Groups the stock-related lookup tables and answers two questions about the stock record
' currently set on a company. The first is its quantities in one warehouse; the second is its
' price for the current customer's price band. Both calls require the company's current stock
' record, and for prices its current customer record, to already match the codes passed. On a
' mismatch they set DataErrorText and return False.
Imports APIClientLibrary
Imports Newtonsoft.Json


Public Class SageLine200stockLookup
    Public warehouse As New SageLine200warehouses
    Public product_groups As New SageLine200product_groups
    Public product_transaction_types As New SageLine200product_transaction_types
    Public warehouse_holdings As New SageLine200warehouse_holdings
    Public product_price_views As New Sage200product_price_views


    ''' <summary>
    ''' Clears every lookup table held here.
    ''' </summary>
    Public Sub ResetAllCache()
        warehouse.ResetAllCache()
        product_transaction_types.ResetAllCache()
        product_groups.ResetAllCache()
        warehouse_holdings.ResetAllCache()
        product_price_views.ResetAllCache()
    End Sub

    ''' <summary>
    ''' Resolves the warehouse code to its id, then fetches the holding for the current stock id in
    ''' that warehouse; on a miss both quantities come back as 0.
    ''' </summary>
    Public Function getStockLevel(ByRef acc As sage200online, Stkcode As String, warehouseCode As String, ByRef qtyInStk As Double, ByRef qtyFree As Double) As Boolean
        If IsNothing(acc.curDB.stock.rec) OrElse acc.curDB.stock.rec.code <> Stkcode Then
            DataErrorText = "Stock not set before calling getCustomerStockPrice"
            Return False
        End If
        Dim whID As Long = acc.curDB.stock.lookup.warehouse.GetIDByCode(warehouseCode)
        getStockLevel = acc.curDB.stock.lookup.warehouse_holdings.getRec(acc.curDB.stock.rec.id, whID)
        If getStockLevel Then
            With acc.curDB.stock.lookup.warehouse_holdings.rec
                qtyInStk = .confirmed_qty_in_stock
                qtyFree = .qtyFree
            End With
        Else
            qtyInStk = 0.0
            qtyFree = 0.0
        End If
    End Function


    Public Function getCustomerStockPrice(ByRef acc As sage200online, customerCode As String, Stkcode As String, qty As Double, ByRef price As Double) As Boolean
        If IsNothing(acc.curDB.customer.rec) OrElse acc.curDB.customer.rec.reference <> customerCode Then
            DataErrorText = "Customer not set before calling getCustomerStockPrice"
            Return False
        End If

        If IsNothing(acc.curDB.stock.rec) OrElse acc.curDB.stock.rec.code <> Stkcode Then
            DataErrorText = "Stock not set before calling getCustomerStockPrice"
            Return False
        End If
        price = 0.0
        ' The price view is looked up by stock id and the customer's price band id, and price
        ' stays 0 when none is found.
        Dim PriceBandID As Long = acc.curDB.customer.rec.price_band_id

        getCustomerStockPrice = acc.curDB.stock.lookup.product_price_views.getRec(acc.curDB.stock.rec.id, PriceBandID)
        If getCustomerStockPrice Then
            price = acc.curDB.stock.lookup.product_price_views.rec.product_price_price
        End If
    End Function
End Class
