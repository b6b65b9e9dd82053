' Fetches single products from v1/products on demand and caches each one found by code and by id,
' keeping the last match in rec. Lookups check rec first, then the private dictionaries, and only
' then query the API with a $filter, so repeated lookups of the same product avoid network calls.
' SearchForTyedSoFar queries by partial text and either returns a single match directly or lets
' the user pick from a list dialog. The lookup and stock_settings objects are owned here and reset
' together with this cache.
Imports APIClientLibrary
Imports Newtonsoft.Json

Public Class SageLine200stock
    Inherits Sage200CommonEntityBig
    Public lookup As New SageLine200stockLookup
    Public stock_settings As New SageLine200stock_settings
    Public Class products
        Public Property id As Long
        Public Property code As String
        Public Property name As String
        Public Property description As String
        Public Property barcode As String
        Public Property allow_sales_order As Boolean
        Public Property product_group_id As Long
        Public Property tax_code_id As Long
        Public Property date_time_updated As DateTime
    End Class
    Enum product_types
        EnumStockItemTypeStock = 0&
        EnumStockItemTypeMisc = 1&
        EnumStockItemTypeServiceLabour = 2&
        EnumStockItemTypeUndefined = 3&
        EnumStockItemTypeSOPItemDespatched = 4&
        EnumStockItemTypeSOPItemNotDespatched = 5&
    End Enum
    ''' <summary>
    ''' The current product; every successful lookup replaces it, and a failed one leaves the
    ''' previous value in place.
    ''' </summary>
    Public Property rec As products
    ''' <summary>
    ''' Filled one product at a time by getRecBy, never by a bulk load, and emptied only by
    ''' ResetAllCache.
    ''' </summary>
    Private recListCode As New Dictionary(Of String, products)
    Private recListID As New Dictionary(Of Long, products)


    Sub New()
        MyBase.objName = "Products"
        MyBase.jsonEndPoint = "v1/products"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Clears this object's state and also resets the owned lookup and stock_settings objects, so
    ''' one call refreshes all three.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        rec = Nothing
        MyBase.ResetAllCache()
        recListCode.Clear()
        recListID.Clear()
        lookup.ResetAllCache()
        stock_settings.ResetAllCache()
    End Sub

    Public Function validate(code As String, Optional searchType As stockSearchTypes = stockSearchTypes.code) As Boolean
        Return getRecBy(searchType, code)
    End Function

    Public Function getRecByCode(code As String) As Boolean
        Return getRecBy(Sage200CommonEntityBig.stockSearchTypes.code, code)
    End Function


    ''' <summary>
    ''' The id arrives as text and is converted to Long inside getRecBy; text that is not a number
    ''' raises an exception there, which ends in DataErrorText and a False result.
    ''' </summary>
    Public Function getRecByID(code As String) As Boolean
        Return getRecBy(Sage200CommonEntityBig.stockSearchTypes.id, code)
    End Function


    ''' <summary>
    ''' Returns True when a product matches and leaves it in rec; RetVal is never changed, so any
    ''' miss or error returns False.
    ''' </summary>
    Private Function getRecBy(searchType As stockSearchTypes, queryTxt As String) As Boolean
        Dim RetVal As Boolean = False
        Try
            If Not IsNothing(rec) Then
                Select Case searchType
                    Case stockSearchTypes.code
                        If rec.code = queryTxt Then
                            Return True
                        End If
                    Case stockSearchTypes.id
                        If rec.id = queryTxt Then
                            Return True
                        End If
                End Select
            End If
            ' For id searches queryTxt is converted to Long to index recListID.
            Select Case searchType
                Case stockSearchTypes.code
                    If recListCode.ContainsKey(queryTxt) Then
                        rec = recListCode.Item(queryTxt)
                        Return True
                    End If
                Case stockSearchTypes.id
                    If recListID.ContainsKey(queryTxt) Then
                        rec = recListID.Item(queryTxt)
                        Return True
                    End If
            End Select

            checkCreateAPIClient()
            Dim retJson = ""
            Select Case searchType
                Case stockSearchTypes.code
                    ' Single quotes are doubled for the filter string, so O'Neil is sent as
                    ' 'O''Neil'; the id filter inserts queryTxt without quotes.
                    retJson = apiClient.Get(jsonEndPoint + "?$filter=code eq '" & Replace(queryTxt, "'", "''") & "'")
                Case stockSearchTypes.id
                    retJson = apiClient.Get(jsonEndPoint + "?$filter=id eq " & queryTxt & "")
            End Select
            If (retJson <> "") Then
                Dim Listrecs = JsonConvert.DeserializeObject(Of IEnumerable(Of SageLine200stock.products))(retJson)
                ' Only the first returned product is used; it is added to both dictionaries unless
                ' its code or id is already present.
                If Listrecs.Count > 0 Then
                    rec = Listrecs(0)
                    If Not recListCode.ContainsKey(rec.code) Then recListCode.Add(rec.code, rec)
                    If Not recListID.ContainsKey(rec.id) Then recListID.Add(rec.id, rec)
                    Return True
                End If
            End If
        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientException
            HandleAPIClientException(ex)
        Catch Excep As Exception
            DataErrorText = Excep.Message
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns the chosen code, or code and name joined by ", " when andReturnCommaName is set, and
    ''' "" when nothing matches, the dialog is not confirmed or the call fails.
    ''' </summary>
    Function SearchForTyedSoFar(TyedSoFar As String,
                                Optional andReturnCommaName As Boolean = False,
                                Optional WindowTitle As String = "") As String
        SearchForTyedSoFar = ""
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
        Try
            Dim cnt As Long = 0
            Dim code As String = ""
            Dim Description As String = ""
            checkCreateAPIClient()
            ' Matches products whose code starts with the typed text or whose name contains it,
            ' asking only for id, code and name.
            Dim ret = apiClient.Get(jsonEndPoint + "?$select=id,code,name&$filter=startswith(code, '" & Replace(TyedSoFar, "'", "''") & "') or contains(name, '" & Replace(TyedSoFar, "'", "''") & "') ")
            If ret <> "" Then
                Dim frm As New frmDisplayList3Col
                Dim lstItem As ListViewItem
                With frm
                    .ListViewBox.Items.Clear()
                    Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of SageLine200stock.products))(ret)
                    For Each stockRec In recs
                        If cnt = 0 Then
                            code = stockRec.code
                            Description = stockRec.name
                        End If
                        lstItem = New ListViewItem
                        lstItem.Text = stockRec.code
                        If cnt = 0 Then lstItem.Selected = True
                        lstItem.SubItems.Add(stockRec.name)
                        .ListViewBox.Items.Add(lstItem)
                        cnt += 1
                    Next
                    ' Exactly one match returns at once without showing the dialog; with two or
                    ' more matches the dialog opens with the first row selected.
                    If cnt = 1 Then
                        If andReturnCommaName Then
                            SearchForTyedSoFar = code & ", " & Description
                        Else
                            SearchForTyedSoFar = code
                        End If
                    Else
                        If cnt > 0 Then
                            .Text = WindowTitle
                            .SetColWidth(0, "", Search_Col1_width)
                            .SetColWidth(1, "", Search_Col2_width)
                            .SetColWidth(2, "", Search_Col3_width)
                            Dim ret2 As DialogResult = .ShowDialog()
                            If .retOk Then
                                SearchForTyedSoFar = .ret_Code
                                If andReturnCommaName Then
                                    ' Only the code comes back from the dialog, so the product is
                                    ' looked up again to obtain its name, which also makes it the
                                    ' current rec.
                                    getRecByCode(SearchForTyedSoFar)
                                    SearchForTyedSoFar = SearchForTyedSoFar & ", " & rec.name
                                End If
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientException
            HandleAPIClientException(ex)
        Catch Excep As Exception
            DataErrorText = Excep.Message
        End Try
    End Function

End Class
