' Looks up single stock records through a shared API client: a product's price in a given price
' band, and a product's holding in a given warehouse. Each getRec builds an OData $filter query on
' its endpoint and deserializes the JSON array with Newtonsoft.Json. It keeps the first matching
' row in the public rec field and returns True only when at least one row came back. On an
' exception it passes the error to the globalsStuff handlers or stores the message in
' DataErrorText, returns False and leaves rec as it was. Sage200Transactions groups three
' transaction helpers so their caches can be reset together.
Imports Newtonsoft.Json
Imports APIClientLibrary
Imports SageID.PublicClient
Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms
Public Class Sage200product_price_views
    Inherits Sage200CommonEntityBig

    Public rec As product_price_views
    ''' <summary>
    ''' Clears the cached price row before the base cache. Because this shadows rather than
    ''' overrides, a call through a base-typed reference runs only the base version and keeps rec.
    ''' </summary>
    Public Shadows Sub ResetAllCache()
        rec = Nothing
        MyBase.ResetAllCache()
    End Sub
    Public Sub New()
        MyBase.New()
        objName = "product_price_views"
        jsonEndPoint = "v1/product_price_views"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Callers must check the Boolean result; on False, rec may still hold the row from an earlier
    ''' successful call.
    ''' </summary>
    Public Function getRec(product_id As Long, price_band_id As Long) As Boolean
        getRec = False
        Try
            globalsStuff.checkCreateAPIClient()
            Dim returnedData = ""

            ' Band ids of 1 or less mean the standard price, so the filter asks for the row
            ' flagged product_price_use_standard instead of a band. For example, band 0 or 1 gives
            ' the standard row, while band 3 filters on price_band_id eq 3.
            If price_band_id <= 1 Then
                returnedData = globalsStuff.apiClient.Get(jsonEndPoint & "?$filter=product_id eq " & product_id & " and product_price_use_standard eq 1")
            Else
                returnedData = globalsStuff.apiClient.Get(jsonEndPoint & "?$filter=product_id eq " & product_id & " and price_band_id eq " & price_band_id & "")
            End If

            If returnedData <> "" Then
                Dim dataAsObjs = JsonConvert.DeserializeObject(Of IEnumerable(Of product_price_views))(returnedData)
                ' When several rows match, only the first is kept and the rest are ignored.
                If dataAsObjs.Count > 0 Then
                    rec = dataAsObjs(0)
                    Return True
                End If
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
    End Function


    Public Class product_price_views
        Public Property product_price_id As Long
        Public Property product_id As Long
        Public Property product_code As String
        Public Property product_name As String
        Public Property product_stock_unit_name As String
        Public Property price_band_id As Long
        Public Property price_band_name As String
        Public Property product_price_use_standard As Boolean
        Public Property product_price_price As Double
        Public Property currency_id As Long
        Public Property currency_name As String
        Public Property currency_symbol As String
        Public Property date_time_updated As Date
        Public Sub New()
        End Sub
    End Class


End Class

Public Class SageLine200warehouse_holdings
    Inherits Sage200CommonEntityBig

    Public rec As warehouse_holdings
    ''' <summary>
    ''' Shadows like the price view class, so only a call through this type also clears rec.
    ''' </summary>
    Public Shadows Sub ResetAllCache()
        rec = Nothing
        MyBase.ResetAllCache()
    End Sub
    Public Sub New()
        MyBase.New()
        objName = "Warehouse Holdings"
        jsonEndPoint = "v1/warehouse_holdings"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Function getRec(product_id As Long, warehouse_id As Long) As Boolean
        getRec = False
        Try
            globalsStuff.checkCreateAPIClient()
            Dim returnedData = ""
            returnedData = globalsStuff.apiClient.Get(jsonEndPoint & "?$filter=product_id eq " & product_id & " and warehouse_id eq " & warehouse_id & "")

            If returnedData <> "" Then
                Dim dataAsObjs = JsonConvert.DeserializeObject(Of IEnumerable(Of warehouse_holdings))(returnedData)
                If dataAsObjs.Count > 0 Then
                    rec = dataAsObjs(0)
                    ' Free quantity is derived locally as stock minus total allocation. For
                    ' example, 10 in stock with 3 allocated gives 7. It goes negative when
                    ' allocations exceed stock.
                    rec.qtyFree = rec.quantity_in_stock - rec.quantity_allocated
                    Return True
                End If
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
    End Function


    Public Class warehouse_holdings
        Public Property id As Long
        Public Property warehouse_id As Long
        Public Property product_id  As Long
        Public Property reorder_level  As Double
        Public Property minimum_level  As Double
        Public Property maximum_level  As Double
        Public Property confirmed_qty_in_stock  As Double
        Public Property unconfirmed_qty_in_stock  As Double
        Public Property quantity_in_stock  As Double
        Public Property quantity_allocated_stock  As Double
        Public Property quantity_allocated_sop  As Double
        Public Property quantity_allocated_bom  As Double
        Public Property quantity_allocated  As Double
        Public Property date_time_updated As Date
        ''' <summary>
        ''' Not part of the API payload; it is filled in by getRec after deserialization.
        ''' </summary>
        Public Property qtyFree As double
        Public Sub New()
        End Sub
    End Class


End Class


    ''' <summary>
    ''' All three helpers are created in the constructor, so ResetAllCache can call each one without
    ''' null checks.
    ''' </summary>
    Public Class Sage200Transactions
    Public lookup As SageLine200transactionLookup
    Public financial As SageLine200transactionFinancial
    Public order As SageLine200transactionOrders
    Public Sub New()
        lookup = New SageLine200transactionLookup
        financial = New SageLine200transactionFinancial()
        order = New SageLine200transactionOrders()
    End Sub

    Public Sub ResetAllCache()
        lookup.ResetAllCache()
        financial.ResetAllCache()
        order.ResetAllCache()

    End Sub

End Class
