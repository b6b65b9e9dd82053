''' <summary>
''' Keeps an in-memory cache of nominal ledger accounts, read through the workspace object given to
''' the constructor, and answers lookups, validation, CSV export and an interactive code search from
''' it. recList is keyed by ACCOUNT_REF and filled lazily: each reader first calls LoadRecsIfNeedBe,
''' which loads the nominal records and then has BankLoadRecsIfNeedBe attach currencies to bank
''' accounts. ResetAllCache empties recList so the next reader reloads from the ledger; the search
''' dialog's refresh option relies on this. Control account lookups skip the cache and query the
''' ledger on each call.
''' </summary>
Public Class SageLine50gl
    Private ows As Object
    ''' <summary>
    ''' Values as read from ACCOUNT_TYPE. none (0) is the "no filter" value for validate and
    ''' SearchForTyedSoFar.
    ''' </summary>
    Public Enum NominalType
        sdoTypeNormal = 1
        sdoTypeBank = 2
        sdoTypeControl = 4
        none = 0
    End Enum
    ''' <summary>
    ''' Passed unchanged to FindControlAccount to choose which control account GetControlAccount
    ''' returns.
    ''' </summary>
    Public Enum controlAccountTypes
        sdoNtNormal = 0
        sdoNtBank = 1
        sdoNtDebtors = 2
        sdoNtCreditors = 3
        sdoNtDefaultBank = 4
        sdoNtSalesTax = 5
        sdoNtPurchaseTax = 6
        sdoNtSalesDiscount = 7
        sdoNtPurchaseDiscount = 8
        sdoNtRetainedEarnings = 9
        sdoNtDefaultSales = 10
        sdoNtAccruals = 11
        sdoNtPrepayments = 12
        sdoNtBadDebts = 13
        sdoNtMispostings = 14
        sdoNtSuspense = 15
        sdoNtDefFinance = 16
    End Enum
    Public Class SageLine50glRec
        Public Code As String = ""
        Public Name As String = ""
        Public AccType As NominalType = SageLine50gl.NominalType.none
        ''' <summary>
        ''' Stays -1 for accounts with no BankData row. Bank accounts hold the CURRENCY field plus
        ''' one, so CURRENCY 0 is stored as 1.
        ''' </summary>
        Public BankCurrency As Long = -1
        Public Function RecordToText() As String
            Dim s As String = "Code:" & Code & ", " & Name & vbCrLf
            s = s & "AccType:" & AccType & vbCrLf
            Return s
        End Function
    End Class
    ''' <summary>
    ''' An empty dictionary counts as "not loaded yet" for LoadRecsIfNeedBe.
    ''' </summary>
    Public recList As New Dictionary(Of String, SageLine50glRec)
    Sub New(ByRef w As Object)
        ows = w
    End Sub
    Public Sub ResetAllCache()
        recList.Clear()
    End Sub
    ''' <summary>
    ''' Writes one CSV row per cached account and returns the row count. Codes pass through CLng, so
    ''' they must be numeric. A BankCurrency below zero is written as 0.
    ''' </summary>
    Public Function exportToCSV(ByVal filename As String) As Long
        LoadRecsIfNeedBe()
        Dim csv As New csvExportClass(filename, acc.exportFormat_dp, acc.exportFormat_True, acc.exportFormat_False, acc.exportFormat_Date)
        Dim cnt As Long = 0
        csv.appendTitles("code,Name,AccType,BankCurrency")
        For Each keyIt As KeyValuePair(Of String, SageLine50glRec) In recList
            Dim c As SageLine50glRec = keyIt.Value
            csv.appendLineData(CLng(c.Code))
            csv.appendLineData(c.Name)
            Select Case c.AccType
                Case NominalType.sdoTypeNormal
                    csv.appendLineData("Normal")
                Case NominalType.sdoTypeBank
                    csv.appendLineData("Bank")
                Case NominalType.sdoTypeControl
                    csv.appendLineData("Control")
                Case Else
                    csv.appendLineData("Unkown")
            End Select
            Dim bank As Long = c.BankCurrency
            If bank < 0 Then bank = 0
            csv.appendLineData(bank)
            csv.finishedLine()
            c = Nothing
            cnt = cnt + 1
        Next
        csv.save()
        csv = Nothing
        Return cnt
    End Function
    ''' <summary>
    ''' Queries the ledger on every call rather than reading recList.
    ''' </summary>
    Public Function GetControlAccount(ByVal ct As controlAccountTypes) As String
        GetControlAccount = ""
        Dim oService As Object = ows.CreateObject("NominalRecord")
        'might not be setup... therefore return empty string with no failure
        If oService.FindControlAccount(ct) Then
            With oService.Fields
                GetControlAccount = .Item("ACCOUNT_REF").Value
            End With
        End If
        oService = Nothing
    End Function
    Public Function validate(ByVal CellValue As String, ByRef DataErrorText As String, Optional ByVal filterType As NominalType = NominalType.none) As Boolean
        LoadRecsIfNeedBe()
        ' In VB an empty string compares equal to Nothing, so empty and null input both fail here.
        If CellValue = Nothing Then
            DataErrorText = "GL Code is invalid. "
            Return False
        End If

        validate = recList.ContainsKey(CellValue)
        ' With a filter, the code must exist and its AccType must equal the filter exactly; a
        ' Normal account fails when sdoTypeBank is asked for. On success DataErrorText is left as
        ' the caller passed it.
        If validate Then If filterType <> NominalType.none Then If recList(CellValue).AccType <> filterType Then validate = False
        If validate = False Then DataErrorText = "GL Code is invalid. "
    End Function
    Private Sub LoadRecsIfNeedBe()
        ' Any failing statement is skipped, including one raised inside BankLoadRecsIfNeedBe, so a
        ' partial load keeps whatever was read. A duplicate ACCOUNT_REF makes Add fail and keeps
        ' the first entry.
        On Error Resume Next
        ' Only an empty cache triggers a load, so a ledger with no nominal records is queried
        ' again on every call.
        If recList.Count > 0 Then Exit Sub

        Dim oService As Object, labelCount As Long, Genvallabel As Long
        oService = ows.CreateObject("NominalRecord")

        Dim findNum As Long = 0

        labelCount = 0
        Genvallabel = 0

        oService.MoveFirst()
        Dim AccType As Long = 0
        Dim ACCOUNT_REF As String = 0
        Dim NAME As String = ""

        ' The body runs before MoveNext is tested, so the record at MoveFirst is read first and
        ' the loop stops after the last record.
        Do
            With oService.Fields
                NAME = .Item("NAME").Value
                ACCOUNT_REF = .Item("ACCOUNT_REF").Value
                AccType = .Item("ACCOUNT_TYPE").Value
            End With
            Dim rec As New SageLine50glRec
            With rec
                .Name = NAME
                .Code = ACCOUNT_REF
                .AccType = AccType
            End With
            recList.Add(ACCOUNT_REF, rec)
        Loop Until oService.MoveNext = False

        oService = Nothing

        ' This runs after recList is filled, so the GetRecord calls inside it find entries and do
        ' not reload.
        BankLoadRecsIfNeedBe()

    End Sub
    ''' <summary>
    ''' Walks BankData and stores CURRENCY plus one on the matching cached account. Bank rows whose
    ''' ACCOUNT_REF is not cached are ignored.
    ''' </summary>
    Private Sub BankLoadRecsIfNeedBe()

        Dim oService As Object, labelCount As Long, Genvallabel As Long
        oService = ows.CreateObject("BankData")

        labelCount = 0
        Genvallabel = 0

        oService.MoveFirst()
        Dim AccType As Long = 0
        Dim ACCOUNT_REF As String = 0
        Dim NAME As String = ""

        Do
            With oService.Fields
                NAME = .Item("NAME").Value
                ACCOUNT_REF = .Item("ACCOUNT_REF").Value
                Dim rec As SageLine50glRec = GetRecord(ACCOUNT_REF)
                If Not IsNothing(rec) Then
                    rec.BankCurrency = .Item("CURRENCY").Value + 1
                End If
            End With
        Loop Until oService.MoveNext = False
        oService = Nothing
    End Sub
    ''' <summary>
    ''' Returns "0" for code 0 or an unknown code. The Long is turned into a string for the lookup,
    ''' so 4000 finds key "4000", but a key stored with leading zeros or padding is not found.
    ''' </summary>
    Public Function RecordToText(ByVal Code As Long) As String
        Dim strReturn As String = 0
        If Code = 0 Then Return strReturn

        LoadRecsIfNeedBe()

        If recList.ContainsKey(Code) Then
            Dim rec As SageLine50glRec = recList(Code)
            If Not IsNothing(rec) Then
                strReturn = rec.RecordToText()
            End If
        End If

        Return strReturn
    End Function
    Public Function GetRecord(ByVal Code As String) As SageLine50glRec
        ' Returns Nothing for an empty or unknown code.
        GetRecord = Nothing
        If Code = "" Then Exit Function
        LoadRecsIfNeedBe()
        If recList.ContainsKey(Code) Then
            Dim g As SageLine50glRec = recList(Code)
            If Not IsNothing(g) Then
                Return g
            End If
        End If
    End Function
    Public Function GetName(ByVal Code As String) As String
        ' Empty or unknown codes give "#INVALID", not an empty name.
        GetName = "#INVALID"
        If Code = "" Then Exit Function
        LoadRecsIfNeedBe()
        If recList.ContainsKey(Code) Then
            Dim g As SageLine50glRec = recList(Code)
            If Not IsNothing(g) Then
                Return g.Name
            End If
        End If
    End Function

    Public Function GetCurrencyNo(ByVal Code As String) As Long
        ' Returns 0 for empty or unknown codes and -1 for a known account with no bank row;
        ' otherwise it returns the stored CURRENCY plus one.
        GetCurrencyNo = 0
        If Code = "" Then Exit Function
        LoadRecsIfNeedBe()
        If recList.ContainsKey(Code) Then
            Dim g As SageLine50glRec = recList(Code)
            If Not IsNothing(g) Then
                Return g.BankCurrency
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the chosen code, or "code, name" when asked, with " - " and the currency symbol
    ''' added under a bank filter. It returns "" when nothing matches or the dialog is not
    ''' confirmed.
    ''' </summary>
    Public Function SearchForTyedSoFar(LookupInFilterRow As Boolean, TyedSoFar As String, WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False, Optional ByVal filterType As NominalType = NominalType.none) As String
        SearchForTyedSoFar = ""
        Dim IncludeAll As Boolean = False
        Dim DoNameSearch As Boolean = False
        Globals.settings.ShouldDoAFullNameSearch(TyedSoFar, IncludeAll, DoNameSearch)
        ' Nothing typed means no search, unless the settings ask for every account to be listed.
        If (TyedSoFar = "" And IncludeAll = False) Then Exit Function
' Refresh in the dialog clears the cache and jumps back here, so the list is rebuilt from a fresh
' load.
tryAgain:
        LoadRecsIfNeedBe()

        Dim dl As New frmDisplayList2Col

        dl.ListViewBox.Items.Clear()
        Dim lvi As ListViewItem

        Dim val As String = ""
        Dim nam As String = ""
        Dim ret_hits As Long = 0
        Dim ret_hitText As String = ""
        Dim chSize As Integer = Len(TyedSoFar)
        Dim ucFilterText As String = UCase(TyedSoFar)


        For Each keyIt As KeyValuePair(Of String, SageLine50glRec) In recList

            Dim ret_NomText As String = ""
            nam = keyIt.Value.Name
            Dim lastRowResult As Boolean = False


            ' A positive filter keeps only accounts of that type. Among those, or with no filter,
            ' a row matches when the key starts with the upper-cased typed text or the name
            ' contains it ignoring case. For example, typing "12" matches key "1200" and any name
            ' containing "12".
            If filterType > 0 Then
                If filterType = keyIt.Value.AccType Then
                    If IncludeAll Then
                        lastRowResult = True
                    Else
                        If Left(keyIt.Key, chSize) = ucFilterText Or InStr(nam, ucFilterText, CompareMethod.Text) > 0 Then lastRowResult = True
                    End If
                End If
            Else
                If IncludeAll Then
                    lastRowResult = True
                Else
                    If Left(keyIt.Key, chSize) = ucFilterText Or InStr(nam, ucFilterText, CompareMethod.Text) > 0 Then lastRowResult = True
                End If

            End If

            If lastRowResult Then


                ' The first hit is remembered and preselected; when it is the only hit, it becomes
                ' the result.
                If ret_hits = 0 Then ret_hitText = keyIt.Key
                lvi = New Windows.Forms.ListViewItem
                lvi.Text = keyIt.Key

                If ret_hits = 0 Then lvi.Selected = True
                If filterType = NominalType.sdoTypeBank Then
                    lvi.SubItems.Add(nam & " - " & acc.currency.GetSymbol(GetCurrencyNo(keyIt.Key)))
                Else
                    lvi.SubItems.Add(nam)

                End If
                dl.ListViewBox.Items.Add(lvi)
                ret_hits = ret_hits + 1

            End If
        Next
        ' One hit skips the dialog. With zero hits neither branch runs, and the result stays "".
        If ret_hits = 1 Then
            'just return it without showing the standdown dialog!
            If andReturnCommaName Then
                If filterType = NominalType.sdoTypeBank Then
                    SearchForTyedSoFar = ret_hitText & ", " & GetName(ret_hitText) & " - " & acc.currency.GetSymbol(GetCurrencyNo(ret_hitText))
                Else
                    SearchForTyedSoFar = ret_hitText & ", " & GetName(ret_hitText)
                End If
            Else
                SearchForTyedSoFar = ret_hitText
            End If

            Exit Function
        ElseIf ret_hits > 0 Then
            dl.Text = WindowTitle
            dl.enableRefresh()
            dl.ShowDialog()
            If dl.retRefresh = True Then
                ResetAllCache()
                GoTo tryAgain

            End If
            ' When retOk is false the result stays "".
            If dl.retOk Then
                SearchForTyedSoFar = dl.ret_Code
                If filterType = NominalType.sdoTypeBank Then
                    If andReturnCommaName Then
                        SearchForTyedSoFar = SearchForTyedSoFar & ", " & GetName(SearchForTyedSoFar) & " - " & acc.currency.GetSymbol(GetCurrencyNo(SearchForTyedSoFar))
                    End If
                Else
                    If andReturnCommaName Then
                        SearchForTyedSoFar = SearchForTyedSoFar & ", " & GetName(SearchForTyedSoFar)
                    End If
                End If
            End If
        End If

        dl = Nothing
    End Function
    ''' <summary>
    ''' Returns -1 both for unknown codes and for known accounts without a bank row; otherwise it
    ''' returns the stored CURRENCY plus one.
    ''' </summary>
    Public Function getBankCurrency(ByVal code As String) As Long
        'Try to see if it is a bank code!
        getBankCurrency = -1
        Dim r As New SageLine50glRec
        r = GetRecord(code)
        If Not IsNothing(r) Then
            Return r.BankCurrency
        End If
    End Function

End Class
