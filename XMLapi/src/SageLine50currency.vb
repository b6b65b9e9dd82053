' Caches the accounts currency table in a dictionary keyed by currency slot number and serves
' validation, name, symbol, rate, conversion and text lookups from it. LoadRecsIfNeedBe fills the
' dictionary from slots 0 to 99 only when it is empty, and the lookups call it before reading,
' apart from the early exits in convert, convertInverse and RecordToText; ResetAllCache empties it
' to force a re-read. SearchForTyedSoFar filters the cache by typed text and can reload it when
' the user asks the list form to refresh.
Imports System.Collections.Generic

Public Class SageLine50currency

    Dim ows As Object
    Sub New(ByRef w As Object)
        ows = w
    End Sub

    Public Sub ResetAllCache()
        Me.recList.Clear()
    End Sub

    ''' <summary>
    ''' Code is stored as text, so it is converted back to a number for the first column.
    ''' </summary>
    Public Function exportToCSV(ByVal filename As String) As Long
        LoadRecsIfNeedBe()
        Dim csv As New csvExportClass(filename, acc.exportFormat_dp, acc.exportFormat_True, acc.exportFormat_False, acc.exportFormat_Date)
        Dim ctr As Long = 0

        csv.appendTitles("code,CurCode,Name,EU Member,ExchangeRate")

        For Each kvp As KeyValuePair(Of Long, SageLine50currency.SageLine50currencyRec) In Me.recList
            With kvp.Value
                csv.appendLineData(CLng(.Code))
                csv.appendLineData(.CurCode)
                csv.appendLineData(.Name)
                csv.appendLineData(.EUmemeber)
                csv.appendLineData(.ExchangeRate, 6)  ' 6 = dp
                csv.finishedLine()
            End With
            ctr += 1
        Next
        csv.save()
        csv = Nothing
        Return ctr
    End Function

    ''' <summary>
    ''' Code holds the slot number as text, set from the loop counter during loading.
    ''' </summary>
    Public Class SageLine50currencyRec
        Public Code As String = ""
        Public CurCode As String = ""
        Public Name As String = ""
        Public Symbol As String = ""    ' NOT EXPORTABLE
        Public ExchangeRate As Double = 0
        Public Locked As Long = 0    ' NOT EXPORTABLE
        Public EUmemeber As Long = 0
        Public Function RecordToText() As String
            RecordToText = "Code:" & Code & ", " & Symbol & " " & Name & vbCrLf
            RecordToText &= "ExchangeRate:" & ExchangeRate & vbCrLf
            RecordToText &= "EUmemeber:" & EUmemeber & vbCrLf
            RecordToText &= "Locked:" & Locked & vbCrLf
        End Function
    End Class

    Public recList As New Dictionary(Of Long, SageLine50currency.SageLine50currencyRec)

    ''' <summary>
    ''' Same rule as the country check but on numeric slot keys, e.g. slots 0, 1 and 2 give
    ''' "...Valid codes are:0, 1, 2".
    ''' </summary>
    Public Function validate(ByVal CurrencyNo As Long, ByRef DataErrorText As String) As Boolean
        LoadRecsIfNeedBe()

        ' first check if ID exists
        Dim ok As Boolean = recList.ContainsKey(CurrencyNo)
        If Not ok Then
            DataErrorText = "Currency code is invalid.  Valid codes are:"
            Dim ctr As Long = 0
            For Each kvp As KeyValuePair(Of Long, SageLine50currency.SageLine50currencyRec) In Me.recList
                If ctr > 0 Then
                    DataErrorText &= ", " & kvp.Key
                Else
                    DataErrorText &= kvp.Key
                End If
                ctr += 1
            Next
        End If
        Return ok
    End Function

    Public Function GetName(ByVal CurrencyNo As Long) As String
        GetName = "#INVALID"
        LoadRecsIfNeedBe()

        If Me.recList.ContainsKey(CurrencyNo) = True Then
            Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
            If Not IsNothing(p) Then
                GetName = p.Name
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns "#INVALID" for an unknown slot, like GetName.
    ''' </summary>
    Public Function GetSymbol(ByVal CurrencyNo As Long) As String
        GetSymbol = "#INVALID"
        LoadRecsIfNeedBe()

        If Me.recList.ContainsKey(CurrencyNo) = True Then
            Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
            If Not IsNothing(p) Then
                GetSymbol = p.Symbol
            End If
        End If
    End Function

    ''' <summary>
    ''' Numbers below 2 return v unchanged without loading. Otherwise v is multiplied by the cached
    ''' rate, e.g. 100 at rate 1.25 gives 125; a rate of zero or less returns v, and a slot not in
    ''' the cache returns 0.
    ''' </summary>
    Public Function convert(ByVal v As Double, ByVal CurrencyNo As Long) As Double
        convert = 0
        If CurrencyNo < 2 Then
            Return v
            ' don't covert
        Else
            LoadRecsIfNeedBe()
            If Me.recList.ContainsKey(CurrencyNo) = True Then
                Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
                If Not IsNothing(p) Then
                    If p.ExchangeRate > 0 Then
                        Return v * p.ExchangeRate
                    Else
                        Return v
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Divides instead of multiplying, so 125 at rate 1.25 gives back 100; the rate check also
    ''' keeps a zero rate from being a divisor. Unknown slots return 0 as in convert.
    ''' </summary>
    Public Function convertInverse(ByVal v As Double, ByVal CurrencyNo As Long) As Double
        convertInverse = 0
        If CurrencyNo < 2 Then
            Return v
            ' don't covert
        Else
            LoadRecsIfNeedBe()
            If Me.recList.ContainsKey(CurrencyNo) = True Then
                Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
                If Not IsNothing(p) Then
                    If p.ExchangeRate > 0 Then
                        Return v / p.ExchangeRate
                    Else
                        Return v
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for an unknown slot, the same value a cached currency whose rate is 0 gives.
    ''' </summary>
    Public Function GetExchangeRate(ByVal CurrencyNo As Long) As Double
        GetExchangeRate = 0
        LoadRecsIfNeedBe()

        If Me.recList.ContainsKey(CurrencyNo) = True Then
            Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
            If Not IsNothing(p) Then
                GetExchangeRate = p.ExchangeRate
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns "" for an unknown slot.
    ''' </summary>
    Public Function GetCurCode(ByVal CurrencyNo As Long) As String
        GetCurCode = ""
        LoadRecsIfNeedBe()
        If Me.recList.ContainsKey(CurrencyNo) = True Then
            Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
            If Not IsNothing(p) Then
                GetCurCode = p.CurCode
            End If
        End If
    End Function

    Public Function RecordToText(ByVal CurrencyNo As Long) As String
        ' Assigning 0 to the String result makes the default text "0", returned for slot 0 and for
        ' unknown slots.
        RecordToText = 0
        If CurrencyNo = 0 Then Exit Function
        LoadRecsIfNeedBe()
        If Me.recList.ContainsKey(CurrencyNo) = True Then
            Dim p As SageLine50currency.SageLine50currencyRec = Me.recList(CurrencyNo)
            If Not IsNothing(p) Then
                RecordToText = p.RecordToText()
            End If
        End If
    End Function
    Private Sub LoadRecsIfNeedBe()
        ' Every slot from 0 to 99 is read whatever the table holds; slots with a blank name are
        ' skipped, so keys can have gaps such as 0, 1, 2, 5.
        If Me.recList.Count > 0 Then Exit Sub
        ' we have probably already loaded 
        Dim tbl As Object = ows.CreateObject("CurrencyData")
        Dim ctr As Long = 0
        For ctr = 0 To 99 Step 1
            tbl.Read(ctr)
            Dim nme As String = tbl.Fields.Item("Name").Value
            ' A blank slot 0 is kept under the name BASE, so the base currency is always cached
            ' and passes validate.
            If ctr = 0 And nme = "" Then
                nme = "BASE"
            End If
            If nme <> "" Then
                Dim n As New SageLine50currency.SageLine50currencyRec
                With n
                    .Name = nme
                    .Code = ctr
                    .CurCode = tbl.Fields.Item("CODE").Value
                    .Symbol = tbl.Fields.Item("Symbol").Value
                    .ExchangeRate = tbl.Fields.Item("EXCHANGE_RATE").Value
                    .Locked = tbl.Fields.Item("LOCKED").Value
                    .EUmemeber = tbl.Fields.Item("EMU_MEMBER").Value
                End With
                recList.Add(ctr, n)
            End If
        Next
        tbl = Nothing
    End Sub


    ''' <summary>
    ''' Works like the country search, except that keys are numbers and the list form offers a
    ''' refresh. Left converts the numeric key to text, so typed "1" matches 1 and 10 to 19; names
    ''' match anywhere ignoring case through CompareMethod.Text.
    ''' </summary>
    Public Function SearchForTyedSoFar(ByVal LookupInFilterRow As Boolean, ByVal TyedSoFar As String, ByVal WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False) As String
        SearchForTyedSoFar = ""
        Dim DoFullNameSearch, searchAllFields As Boolean
        DoFullNameSearch = False
        searchAllFields = False


        settings.ShouldDoAFullNameSearch(TyedSoFar, DoFullNameSearch, searchAllFields)
        If TyedSoFar = "" And DoFullNameSearch = False Then Exit Function
' Target of the refresh loop: the cache is reloaded and the match list rebuilt in a new form.
Again:

        LoadRecsIfNeedBe()

        Dim f As New frmDisplayList2Col
        f.ListViewBox.Items.Clear()
        Dim itmX As ListViewItem

        Dim ky As String = ""
        Dim nme As String = ""
        Dim curCode As Long = 0
        Dim firstCode As String = ""
        Dim ln As Integer = Len(TyedSoFar)
        Dim us As String = UCase(TyedSoFar)
        For Each kvp As KeyValuePair(Of Long, SageLine50currency.SageLine50currencyRec) In Me.recList
            Dim FoundItem As String = ""
            nme = kvp.Value.Name
            Dim WeFoundIt As Boolean = False
            If DoFullNameSearch Then
                WeFoundIt = True
            Else
                If Left(kvp.Key, ln) = us Or InStr(nme, us, CompareMethod.Text) > 0 Then WeFoundIt = True
            End If
            If WeFoundIt Then
                ' The numeric key becomes text here, and GetName converts firstCode back to a
                ' number below.
                If curCode = 0 Then firstCode = kvp.Key
                itmX = New ListViewItem
                itmX.Text = kvp.Key
                If curCode = 0 Then itmX.Selected = True

                itmX.SubItems.Add(nme)
                f.ListViewBox.Items.Add(itmX)
                curCode += 1
            End If
        Next kvp
        If curCode = 1 Then
            If andReturnCommaName Then
                SearchForTyedSoFar = firstCode & ", " & GetName(firstCode)
            Else
                SearchForTyedSoFar = firstCode
            End If

        ElseIf curCode > 0 Then
            f.Text = WindowTitle
            f.enableRefresh()
            Dim dr As Windows.Forms.DialogResult = f.ShowDialog()
            ' A refresh choice clears the cache and jumps back to Again, re-reading the table and
            ' showing the dialog again; otherwise the OK result is used.
            If f.retRefresh Then
                ResetAllCache()
                GoTo Again
            End If
            If f.retOk Then
                SearchForTyedSoFar = f.ret_Code
                ' With andReturnCommaName, e.g. slot 2 named Euro gives "2, Euro".
                If andReturnCommaName Then SearchForTyedSoFar &= ", " & GetName(SearchForTyedSoFar)
            End If
        End If
        f = Nothing
    End Function


End Class
