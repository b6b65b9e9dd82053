' Looks up suppliers through an OData-style REST endpoint and keeps the last match in rec. The
' lookup helpers all call getRecBy, which first checks the cached record and calls the API only
' when the cache does not match. SearchForTyedSoFar runs a partial-text query and either returns a
' single match straight away or shows a three-column pick list. Errors go to inherited handlers or
' DataErrorText instead of being thrown. ResetAllCache clears rec, so the next lookup goes to the
' API.
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports APIClientLibrary
Imports Sage200onlineLib.Sage200CommonEntityBig

Public Class SageLine200Supplier
    Inherits Sage200CommonEntityBig

    ''' <summary>
    ''' Holds the last supplier that getRecBy found. Each successful API lookup replaces it, and
    ''' ResetAllCache clears it.
    ''' </summary>
    Public Property rec As suppliers

    ''' <summary>
    ''' jsonEndPoint is the base of every query below. The column widths are applied to the pick
    ''' list in SearchForTyedSoFar, with the third column set to width 0.
    ''' </summary>
    Public Sub New()
        Me.objName = "Suppliers"
        Me.jsonEndPoint = "v1/suppliers"
        Me.Search_Col1_width = 100
        Me.Search_Col2_width = 1000
        Me.Search_Col3_width = 0
    End Sub
    ''' <summary>
    ''' Clears rec before the base reset, so a later getRecBy cannot be answered from a record
    ''' loaded earlier.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        rec = Nothing
        MyBase.ResetAllCache()
    End Sub

    ''' <summary>
    ''' Same lookup as getRecBy, so a True result also leaves the matching supplier in rec.
    ''' </summary>
    Public Function validate(ByVal code As String, Optional ByVal searchType As custSuppSearchTypes = custSuppSearchTypes.code) As Boolean
        validate = getRecBy(searchType, code)
    End Function
    Public Function getRecByCode(ByVal code As String) As Boolean
        getRecByCode = getRecBy(custSuppSearchTypes.code, code)
    End Function
    Public Function getRecByID(ByVal code As String) As Boolean
        getRecByID = getRecBy(custSuppSearchTypes.id, code)
    End Function
    Public Function getRecByShortName(ByVal code As String) As Boolean
        getRecByShortName = getRecBy(custSuppSearchTypes.shortname, code)
    End Function

    ''' <summary>
    ''' Returns True when rec holds a match afterwards. An empty query returns False without any
    ''' request. For example, if rec.reference is "ABC01" and a code search asks for "ABC01", it
    ''' returns True and makes no API call.
    ''' </summary>
    Private Function getRecBy(ByVal searchType As custSuppSearchTypes, ByVal queryTxt As String) As Boolean
        getRecBy = False
        If queryTxt = "" Then getRecBy = False : Exit Function
        Try
            'check existing loaded rec
            If Not IsNothing(rec) Then
                Select Case searchType
                    Case custSuppSearchTypes.code
                        If rec.reference = queryTxt Then Return True
                    Case custSuppSearchTypes.id
                        If rec.id = queryTxt Then Return True
                    Case custSuppSearchTypes.shortname
                        If rec.short_name = queryTxt Then Return True
                End Select
            End If

            ' Reached only when the cached record did not match.
            checkCreateAPIClient()
            Dim res As String = ""
            Select Case searchType
                Case custSuppSearchTypes.code
                    ' Single quotes are doubled, so O'Neil becomes 'O''Neil' inside the filter
                    ' literal.
                    res = apiClient.Get(jsonEndPoint & "?$filter=reference eq '" & Replace(queryTxt, "'", "''") & "'")
                Case custSuppSearchTypes.id
                    ' The id is compared as a number, so it is placed in the filter without
                    ' quotes.
                    res = apiClient.Get(jsonEndPoint & "?$filter=id eq " & queryTxt & "")
                Case custSuppSearchTypes.shortname
                    res = apiClient.Get(jsonEndPoint & "?$filter=short_name eq '" & Replace(queryTxt, "'", "''") & "'")
            End Select

            ' An empty response is treated as not found.
            If res = "" Then Return False

            ' Only the first result is kept. With no results, control falls through to the False
            ' set at the top.
            Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of suppliers))(res)
            If recs.Count > 0 Then
                rec = recs(0)
                Return True
            End If
        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            HandleAPIClientException(ex)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns "" when nothing matches, when the user does not confirm the dialog, or when an error
    ''' is caught. The default window title is built from objName.
    ''' </summary>
    Public Function SearchForTyedSoFar(ByVal TyedSoFar As String, Optional ByVal andReturnCommaName As Boolean = False, Optional ByVal WindowTitle As String = "") As String
        SearchForTyedSoFar = ""
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
        Try
            Dim cnt As Long = 0
            Dim stayCode As String = ""
            Dim stayNam As String = ""
            'full line search...
            checkCreateAPIClient()
            Dim safeText As String = Replace(TyedSoFar, "'", "''")
            ' Finds suppliers whose reference starts with the text or whose name contains it, and
            ' requests only four fields.
            Dim res = apiClient.Get(jsonEndPoint & "?$select=id,reference,name,short_name&$filter=startswith(reference, '" & safeText & "') or contains(name, '" & safeText & "') ")
            If res = "" Then Exit Function
            Dim frm = New frmDisplayList3Col
            Dim lvi As System.Windows.Forms.ListViewItem
            With frm
                .ListViewBox.Items.Clear()
                Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of suppliers))(res)
                For Each supp As suppliers In recs
                    ' Keeps the first record so that a single match can be returned without
                    ' showing the list.
                    If cnt = 0 Then stayCode = supp.reference : stayNam = supp.name
                    lvi = New System.Windows.Forms.ListViewItem
                    lvi.Text = supp.reference
                    If cnt = 0 Then lvi.Selected = True
                    lvi.SubItems.Add(supp.name)
                    .ListViewBox.Items.Add(lvi)
                    cnt = cnt + 1
                Next
                ' A single match is returned directly. With andReturnCommaName it comes back as,
                ' for example, "ABC01, Example Supplies".
                If cnt = 1 Then
                    If andReturnCommaName Then
                        SearchForTyedSoFar = stayCode & ", " & stayNam
                    Else
                        SearchForTyedSoFar = stayCode
                    End If
                Else
                    If cnt > 0 Then
                        .Text = WindowTitle
                        .SetColWidth(0, "", Search_Col1_width)
                        .SetColWidth(1, "", Search_Col2_width)
                        .SetColWidth(2, "", Search_Col3_width)
                        Dim ans = .ShowDialog
                        ' The chosen code is used only when retOk is set. To add the name,
                        ' getRecByCode reloads rec, which may send a request; if that lookup
                        ' fails, the bare code is returned.
                        If .retOk Then
                            SearchForTyedSoFar = .ret_Code
                            If andReturnCommaName Then
                                If getRecByCode(SearchForTyedSoFar) Then SearchForTyedSoFar = SearchForTyedSoFar & ", " & rec.name
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            HandleAPIClientException(ex)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Supplier record deserialized by Json.NET, with member names matching the JSON field names.
    ''' Json.NET fills both the properties and the public fields. The search query selects only four
    ''' fields, so the other members keep their defaults in those results.
    ''' </summary>
    Public Class suppliers
        Public Property id As Long
        Public Property reference As String
        Public Property name As String
        Public Property short_name As String
        Public Property on_hold As Boolean
        Public Property account_status_type As String
        Public Property exchange_rate_type As String
        Public Property currency_id As Long

        Public telephone_country_code As String
        Public telephone_area_code As String
        Public telephone_subscriber_number As String

        Public fax_country_code As String
        Public fax_area_code As String
        Public fax_subscriber_number As String

        Public website As String
        Public credit_limit As Double
        Public country_code_id As Long

        Public default_tax_code_id As Long
        Public vat_number As String

        Public Property analysis_code_1 As String
        Public Property analysis_code_2 As String
        Public Property analysis_code_3 As String
        Public Property analysis_code_4 As String
        Public Property analysis_code_5 As String

        Public Property date_time_updated As Date
    End Class


End Class
