''' <summary>
''' Keeps an in-memory cache of price list records, read through ows, keyed by the type letter
''' followed by the reference. Every lookup (validate, GetName, GetCurrency, RecordToText,
''' SearchForTyedSoFar) first calls LoadRecsIfNeedBe, which fills recList only while it is empty.
''' ResetAllCache empties it so the next lookup reloads it, and addnewToList adds one entry
''' directly. SearchForTyedSoFar filters the cache by the typed text and type, then returns the
''' single match or asks the user through a two-column dialog.
''' </summary>
Public Class SageLine50stockPriceList
    Dim ows As Object ' outlookwindow class
    ''' <summary>
    ''' Empty means not loaded yet; a general price list "TRADE" is stored under "PTRADE".
    ''' </summary>
    Public recList As New Dictionary(Of String, SageLine50currencyRec)

    Public Sub New(ByRef w As Object)
        ows = w
    End Sub

    ''' <summary>
    ''' Each value is the character code of its letter, so the TYPE field read from a record
    ''' compares directly with these members.
    ''' </summary>
    Enum priceListType
        supplier = Asc("U")
        custSpecialPrice = Asc("S")
        priceList = Asc("P")
    End Enum

    ''' <summary>
    ''' A value that matches no member gives "", so that record's key is its bare reference.
    ''' </summary>
    Function convertpriceListTypetoChar(ByVal priceListType As priceListType) As String
        Dim result As String = ""
        Select Case priceListType
            Case priceListType.supplier
                result = "U"
            Case priceListType.custSpecialPrice
                result = "S"
            Case priceListType.priceList
                result = "P"
        End Select
        convertpriceListTypetoChar = result
    End Function
    Sub ResetAllCache()
        recList.Clear()
    End Sub

    ''' <summary>
    ''' Adds an "ALL" row first, then one row per general price list (type P), reading records
    ''' directly rather than from the cache.
    ''' </summary>
    Public Sub populateListBoxWithPriceLists(ByVal list As ListView)
        Dim objViews As Object
        Dim intTotalRecordCount As Long

        objViews = acc.oWS.CreateObject("PriceListRecord")
        intTotalRecordCount = objViews.Count

        objViews.MoveFirst()
        Dim item As ListViewItem
        item = New ListViewItem
        item.Text = "ALL"
        item.SubItems.Add("Get all Products")
        list.Items.Add(item)

        Do
            If objViews.Fields.Item("TYPE").Value = SageLine50stockPriceList.priceListType.priceList Then
                item = New ListViewItem
                item.Text = objViews.Fields.Item("REFERENCE").Value
                item.SubItems.Add(objViews.Fields.Item("NAME").Value)
                list.Items.Add(item)
            End If
        Loop Until Not objViews.MoveNext

        objViews = Nothing

    End Sub

    ''' <summary>
    ''' On failure DataErrorText lists the Code of every cached record, whatever its type.
    ''' </summary>
    Public Function validate(ByVal CellValue As String, ByRef DataErrorText As String, ByVal filter As priceListType) As Boolean

        LoadRecsIfNeedBe()
        validate = recList.ContainsKey(convertpriceListTypetoChar(filter) & CellValue)
        If validate = False Then
            DataErrorText = "Price List code is invalid.  Valid codes are:"
            ' The counter only decides whether ", " goes before a code, giving "Valid codes are:A,
            ' B".
            Dim counter As Long = 0
            For Each rec In recList
                If counter > 0 Then
                    DataErrorText = DataErrorText & ", " & rec.Value.Code
                Else
                    DataErrorText = DataErrorText & rec.Value.Code
                End If
                counter = counter + 1
            Next
        End If
    End Function
    Public Function validate(ByVal code As String, ByVal filter As priceListType) As Boolean
        validate = False
        LoadRecsIfNeedBe()
        If recList.ContainsKey(convertpriceListTypetoChar(filter) & code) Then
            validate = True
        End If
    End Function

    ''' <summary>
    ''' Gives "#INVALID" when no record has that letter and code.
    ''' </summary>
    Public Function GetName(ByVal code As String, ByVal filter As priceListType) As String
        GetName = "#INVALID"
        LoadRecsIfNeedBe()
        If recList.ContainsKey(convertpriceListTypetoChar(filter) & code) Then
            Dim r As SageLine50currencyRec
            r = recList.Item(convertpriceListTypetoChar(filter) & code)
            If Not IsNothing(r) Then
                GetName = r.Name
            End If
        End If
    End Function
    ''' <summary>
    ''' The stored Long currency becomes the Boolean result, so any non-zero currency gives True.
    ''' </summary>
    Public Function GetCurrency(ByVal code As String, ByVal filter As priceListType) As Boolean
        GetCurrency = False
        LoadRecsIfNeedBe()
        If recList.ContainsKey(convertpriceListTypetoChar(filter) & code) Then
            Dim r As SageLine50currencyRec
            r = recList.Item(convertpriceListTypetoChar(filter) & code)
            If Not IsNothing(r) Then
                GetCurrency = r.currency
            End If
        End If
    End Function
    Function RecordToText(ByVal code As String, ByVal filter As priceListType) As String
        RecordToText = ""
        LoadRecsIfNeedBe()
        If recList.ContainsKey(convertpriceListTypetoChar(filter) & code) Then
            Dim r As SageLine50currencyRec
            r = recList.Item(convertpriceListTypetoChar(filter) & code)
            If Not IsNothing(r) Then
                RecordToText = r.RecordToText
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads only when the cache is empty, so a cache holding only entries from addnewToList is
    ''' never filled from the records.
    ''' </summary>
    Private Sub LoadRecsIfNeedBe()
        If recList.Count > 0 Then Exit Sub

        ' Any failing statement is skipped, so a repeated key makes recList.Add fail silently and
        ' the first entry for that key stays.
        On Error Resume Next
        Dim objViews As Object
        objViews = ows.CreateObject("PriceListRecord")
        Do
            Dim name As String = objViews.Fields.Item("NAME").Value
            Dim code As String = objViews.Fields.Item("REFERENCE").Value
            Dim prType As Long = objViews.Fields.Item("TYPE").Value
            ' A blank supplier list takes the name acc.supplier.GetName returns for its reference;
            ' the other two types get "No Name".
            If name = "" Then
                Select Case prType
                    Case priceListType.custSpecialPrice
                        name = "No Name"
                    Case priceListType.priceList
                        name = "No Name"
                    Case priceListType.supplier
                        name = acc.supplier.GetName(code)
                End Select
            End If
            Dim newCur As New SageLine50currencyRec
            With newCur
                .Name = name
                .Code = code
                .currency = objViews.Fields.Item("CURRENCY").Value
                .prType = prType
            End With
            recList.Add(convertpriceListTypetoChar(prType) & code, newCur)
        Loop Until Not objViews.MoveNext
        objViews = Nothing
    End Sub

    Public Function SearchForTyedSoFar(ByVal LookupInFilterRow As Boolean, ByVal TyedSoFar As String, ByVal WindowTitle As String, ByVal andReturnCommaName As Boolean, ByVal filter As priceListType) As String
        'this function used when the use tye characters into the combo cell and spaces before moving to another cell.
        'Returns the first or only one found to match
        'If LookupInFilterRow is false, it searches for the TyedSoFar string ANYWHERE inthe name. If True, it starts the search from the beginning of the name

        '2. Create a list of possibilities that match the TyedSoFar into a ListBox

        SearchForTyedSoFar = ""
        Dim DoFullListLookup As Boolean = False
        Dim DoNameSearch As Boolean = False
        Call settings.ShouldDoAFullNameSearch(TyedSoFar, DoFullListLookup, DoNameSearch)

        ' Empty typed text searches nothing unless the full-list flag is set.
        If TyedSoFar = "" And DoFullListLookup = False Then Exit Function
        LoadRecsIfNeedBe()


        Dim d As New frmDisplayList2Col
        d.ListViewBox.Items.Clear()


        '---- to collect the records the user tyed
        Dim listBoxItemCoded As String = ""
        Dim listBoxItem As String = ""
        Dim countFoundItems As Long = 0
        Dim firstFoundItem As String = ""
        Dim TyedSoFarUCase As String = UCase(TyedSoFar)
        Dim newtext As String
        ' Prefixing the filter letter lets the text match the start of a cache key: filter
        ' priceList and "tr" give "PTR", which matches "PTRADE".
        newtext = convertpriceListTypetoChar(filter) & TyedSoFarUCase
        Dim TyedSoFarLen = Len(newtext)


        For Each rec In recList
            listBoxItem = rec.Value.Name
            Dim AddToDialogAndList As Boolean = False
            If DoFullListLookup Then
                AddToDialogAndList = True
            Else
                ' A record matches when its key starts with the prefixed text or its name contains
                ' the typed text anywhere, ignoring case.
                If Left(rec.Key, TyedSoFarLen) = newtext Or InStr(listBoxItem, TyedSoFarUCase, CompareMethod.Text) > 0 Then
                    AddToDialogAndList = True
                End If
            End If

            ' Only records of the requested type are kept, even in a full-list lookup.
            If AddToDialogAndList = True And rec.Value.prType = filter Then
                If countFoundItems = 0 Then
                    firstFoundItem = rec.Key
                End If

                '---- add to listview
                Dim litem = New ListViewItem
                litem.Text = rec.Key
                If countFoundItems = 0 Then
                    litem.Selected = True
                End If
                litem.SubItems.Add(listBoxItem)
                d.ListViewBox.Items.Add(litem)


                countFoundItems = countFoundItems + 1
            End If

        Next

        ' One match returns at once without a dialog, always as "code, name" whatever
        ' andReturnCommaName says; key "PTRADE" gives "TRADE, " and its name.
        If countFoundItems = 1 Then
            firstFoundItem = stripTypeFromStart(firstFoundItem)
            SearchForTyedSoFar = firstFoundItem & ", " & GetName(firstFoundItem, filter)
        ElseIf countFoundItems > 0 Then
            d.Text = WindowTitle

            Dim dr As DialogResult = d.ShowDialog()
            ' If the dialog is cancelled the result stays "". The list shows the cache key, so
            ' its type letter is removed from the chosen code.
            If d.retOk = True Then
                SearchForTyedSoFar = stripTypeFromStart(d.ret_Code)
                If andReturnCommaName Then
                    SearchForTyedSoFar = SearchForTyedSoFar & ", " & GetName(SearchForTyedSoFar, filter)
                End If
            End If
        End If

        d = Nothing
    End Function
    ''' <summary>
    ''' Drops the leading type letter; text of one character or less comes back unchanged.
    ''' </summary>
    Function stripTypeFromStart(ByVal t As String) As String
        If Len(t) > 1 Then
            stripTypeFromStart = Right(t, Len(t) - 1)
        Else
            stripTypeFromStart = t
        End If
    End Function
    ''' <summary>
    ''' There is no error handler here, so adding a letter and code already in recList raises the
    ''' Dictionary error.
    ''' </summary>
    Public Sub addnewToList(ByVal Code As String, ByVal Name As String, ByVal Currency As Long, ByVal prType As Long)
        Dim newCur As New SageLine50currencyRec
        With newCur
            .Name = Name
            .Code = Code
            .currency = Currency
            .prType = prType
        End With
        recList.Add(convertpriceListTypetoChar(prType) & Code, newCur)
    End Sub

    ''' <summary>
    ''' One cached price list entry; prType holds the enum value, the character code, not the letter
    ''' itself.
    ''' </summary>
    Public Class SageLine50currencyRec
        Public Code As String = "" ' Trade Line Price Code 
        Public Name As String = "" ' Description
        Public currency As Long = 0
        Public prType As Long = 0 'Supplier = U, special = s, general = p

        ''' <summary>
        ''' Gives two lines: code and name, then currency.
        ''' </summary>
        Public Function RecordToText() As String
            Dim result As String
            result = "Code:" & Me.Code & " " & Me.Name & vbCrLf
            result = result & "currency:" & Me.currency & vbCrLf
            RecordToText = result
        End Function
    End Class
End Class
