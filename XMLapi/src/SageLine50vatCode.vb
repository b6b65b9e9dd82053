' Holds the tax codes of an accounting data source and answers lookups, validation, tax
' arithmetic, text rendering, CSV export and interactive picking from them. Every lookup first
' calls LoadRecsIfNeedBe, which fills vatList once from record 1 of a "ControlData" object made by
' the object passed to the constructor. After that the dictionary acts as a cache shared by all
' methods until ResetAllCache clears it, and the next lookup then reloads it. Keys are the slot
' numbers as strings, "0" to "99".
Imports System.Data.Odbc

Public Class SageLine50vatCode
    Private ows As Object
    Public vatList As New Dictionary(Of String, SageLine50vatRec)
    Public defaults As New SageLine50vatDef

    ''' <summary>
    ''' Writes one CSV row per cached code, in dictionary order, using the number, boolean and date
    ''' formats from acc, and returns the number of rows written.
    ''' </summary>
    Public Function exportToCSV(filename As String) As Long
        LoadRecsIfNeedBe()
        Dim co As New csvExportClass(filename, acc.exportFormat_dp, acc.exportFormat_True, acc.exportFormat_False, acc.exportFormat_Date)

        Dim ret As Long = 0
        co.appendTitles("code,Description,ecSalesField,ecPurchasesField,taxRate")
        For Each it In vatList
            With it.Value
                co.appendLineData(.Code)
                co.appendLineData(.Description)
                co.appendLineData(.ecSalesField)
                co.appendLineData(.ecPurchasesField)
                co.appendLineData(.taxRate, 2)
                co.finishedLine()
            End With
            ret = ret + 1
        Next
        co.save()
        co = Nothing
        exportToCSV = ret
    End Function

    ''' <summary>
    ''' The object is only stored here; it is used later to create the ControlData object when the
    ''' cache is loaded.
    ''' </summary>
    Sub New(ByRef w As Object)
        ows = w
    End Sub

    Public Sub ResetAllCache()
        vatList.Clear()
    End Sub

    ' Returns TRUE if valid
    Public Function validate(CellValue As String, ByRef DataErrorText As String) As Boolean
        LoadRecsIfNeedBe()
        validate = vatList.ContainsKey(CellValue)
        If validate = False Then
            DataErrorText = "TAX Code is invalid.  Valid codes are:"
            Dim cnt As Long = 0
            For Each it In vatList
                If cnt > 0 Then
                    DataErrorText = DataErrorText + ", " + it.Key
                Else
                    DataErrorText = DataErrorText + it.Key
                End If
                cnt = cnt + 1
            Next
        End If
    End Function

    Private Sub LoadRecsIfNeedBe()

        ' Slot 9 is always added, so a completed load leaves Count above zero and this check stops
        ' any reload until ResetAllCache.
        If vatList.Count > 0 Then
            Exit Sub
        End If

        Dim ow As Object = ows.CreateObject("ControlData")
        ow.Read(1)
        Dim t As Integer = 0
        ' Scans slots 0 through 99 and reads the fields named T<n>_Inuse, T<n>_Description and so
        ' on.
        Do
            Dim nrec As New SageLine50vatRec
            '"T99_Inuse"
            Dim nID = CStr(t)
            Dim inUse As Long = ow.Fields.Item("T" + CStr(t) + "_Inuse").Value
            Dim NAME As String = ow.Fields.Item("T" + CStr(t) + "_Description").Value

            ' A slot is kept when its in-use value is nonzero and its description is non-empty;
            ' slot 9 is kept whatever its fields hold.
            If (inUse And (NAME <> "")) Or (nID = "9") Then
                With nrec
                    .Code = nID
                    .Description = NAME
                    .ecSalesField = ow.Fields.Item("T" + CStr(t) + "_EuroSale").Value
                    .ecPurchasesField = ow.Fields.Item("T" + CStr(t) + "_EuroPurchase").Value
                    .taxRate = ow.Fields.Item("T" + CStr(t) + "_Rate").Value
                End With
                vatList.Add(nID, nrec)
            End If
            t = t + 1
        Loop While t <= 99
        ow = Nothing

    End Sub

    ''' <summary>
    ''' An empty or unknown code gives False; an empty code returns before the cache is loaded.
    ''' </summary>
    Public Function GetISecSalesField(Code As String) As Boolean
        GetISecSalesField = False
        If Code = "" Then
            Exit Function
        End If
        LoadRecsIfNeedBe()
        If vatList.ContainsKey(Code) = True Then
            Dim rc = vatList.Item(Code)
            If IsNothing(rc) = False Then
                GetISecSalesField = rc.ecSalesField
            End If
        End If
    End Function

    Public Function GetISecPurchaseField(Code As String) As Boolean
        GetISecPurchaseField = False
        If Code = "" Then
            Exit Function
        End If
        LoadRecsIfNeedBe()
        If vatList.ContainsKey(Code) = True Then
            Dim rc = vatList.Item(Code)
            If IsNothing(rc) = False Then
                GetISecPurchaseField = rc.ecPurchasesField
            End If
        End If
    End Function

    ''' <summary>
    ''' Gives the tax part of a gross amount: net = gross / (1 + rate/100), rounded to 2 places,
    ''' then gross minus net. For 10 at 20%, net rounds to 8.33 and the result is 1.67. A zero rate
    ''' gives 0.
    ''' </summary>
    Public Function calculateInclusiveVAT(TotalValue As Double, TaxRatePercent As Double) As Double
        If TaxRatePercent <> 0 Then
            calculateInclusiveVAT = Math.Round(TotalValue - Math.Round((TotalValue / (1 + (TaxRatePercent / 100))), 2), 2)
        Else
            calculateInclusiveVAT = 0
        End If
    End Function

    ''' <summary>
    ''' Returns -1 for an empty or unknown code, so callers can tell a missing code from a real 0%
    ''' rate.
    ''' </summary>
    Public Function GetVARRate(Code As String) As Double
        GetVARRate = -1
        If Code = "" Then
            Exit Function
        End If
        LoadRecsIfNeedBe()
        If vatList.ContainsKey(Code) = True Then
            Dim rc = vatList.Item(Code)
            If IsNothing(rc) = False Then
                GetVARRate = rc.taxRate
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns "#INVALID" for an empty or unknown code.
    ''' </summary>
    Public Function GetName(Code As String) As String
        GetName = "#INVALID"
        If Code = "" Then
            Exit Function
        End If
        LoadRecsIfNeedBe()
        If vatList.ContainsKey(Code) = True Then
            Dim rc = vatList.Item(Code)
            If IsNothing(rc) = False Then
                GetName = rc.Description
            End If
        End If
    End Function

    Public Function SearchForTyedSoFar(LookupInFilterRow As Boolean, TyedSoFar As String, WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False, Optional ByVal filterECVAT As Boolean = False, Optional ByVal returnForPurchase As Boolean = False) As String
        SearchForTyedSoFar = ""
        Dim IncludeAll As Boolean = False
        Dim DoNameSearch As Boolean = False
        ' Sets IncludeAll from the typed text. When it is set, every code is listed and no text
        ' matching is done.
        settings.ShouldDoAFullNameSearch(TyedSoFar, IncludeAll, DoNameSearch)

        If (TyedSoFar = "") And (IncludeAll = False) Then Exit Function ' nothing typed so nothing to look for

        Dim frm As frmDisplayList2Col
        ' Repeats only when the dialog's refresh is used. The cache is cleared, reloaded at the
        ' top of the loop, and a new form is built.
        Do

            LoadRecsIfNeedBe()

            frm = New frmDisplayList2Col
            frm.ListViewBox.Items.Clear()
            Dim litem As ListViewItem

            Dim nam As String = ""
            Dim desc As String = ""
            Dim cnt_possible As Long = 0
            Dim lastPossible As String = ""

            Dim lenTyed As Integer = Len(TyedSoFar)
            Dim TyedSoFarUc As String = UCase(TyedSoFar)
            For Each kvp As KeyValuePair(Of String, SageLine50vatRec) In vatList
                Dim stageNam As String = ""
                Dim shoudlList As Boolean = False
                Dim passesIncludeFilters As Boolean = False

                desc = kvp.Value.Description

                If IncludeAll Then
                    shoudlList = True
                Else
                    stageNam = kvp.Key
                    ' A code matches when it starts with the typed text, equals "T" plus the typed
                    ' text, or when its description contains the text, ignoring case. Typing "1"
                    ' matches keys "1" and "10" to "19".
                    If (Left(stageNam, lenTyed) = TyedSoFarUc) Or (stageNam = "T" + TyedSoFarUc) Or (InStr(desc, TyedSoFarUc, CompareMethod.Text) > 0) Then
                        shoudlList = True
                    End If
                End If

                ' With filterECVAT, a matching code is kept only if its EC purchases flag (for
                ' purchases) or its EC sales flag (otherwise) is set.
                If filterECVAT Then
                    If shoudlList Then
                        If returnForPurchase Then
                            passesIncludeFilters = kvp.Value.ecPurchasesField
                        Else
                            passesIncludeFilters = kvp.Value.ecSalesField
                        End If
                    End If
                Else
                    passesIncludeFilters = True
                End If


                If shoudlList And passesIncludeFilters Then
                    ' The first match is remembered and preselected. It becomes the result
                    ' directly when it turns out to be the only match.
                    If cnt_possible = 0 Then lastPossible = kvp.Key
                    litem = New ListViewItem
                    litem.Text = kvp.Key
                    litem.SubItems.Add(desc)
                    If cnt_possible = 0 Then
                        litem.Selected = True
                    End If
                    frm.ListViewBox.Items.Add(litem)
                    cnt_possible = cnt_possible + 1
                End If
            Next

            ' Exactly one match returns it without showing any dialog. It can be followed by ", "
            ' and its description.
            If cnt_possible = 1 Then
                If andReturnCommaName Then
                    SearchForTyedSoFar = lastPossible + ", " + GetName(lastPossible)
                Else
                    SearchForTyedSoFar = lastPossible
                End If

                GoTo endSearch
            End If

            If cnt_possible > 0 Then
                frm.Text = WindowTitle
                frm.enableRefresh()
                Dim dlgResult = frm.ShowDialog()
                ' After a refresh the loop runs again. Otherwise the dialog's code is returned
                ' when it was confirmed, or "" when it was not.
                If frm.retRefresh = True Then
                    ResetAllCache()
                Else
                    If frm.retOk Then
                        SearchForTyedSoFar = frm.ret_Code
                        If andReturnCommaName Then
                            SearchForTyedSoFar = SearchForTyedSoFar + ", " + GetName(SearchForTyedSoFar)
                        End If
                    End If
                    Exit Do
                End If
            Else
                ' No matches ends the search with "".
                Exit Do
            End If

        Loop

endSearch:
        frm = Nothing

    End Function

    ''' <summary>
    ''' Builds four lines separated by CRLF; the boolean flags print as True or False. An empty or
    ''' unknown code gives "".
    ''' </summary>
    Public Function RecordToText(Code As String) As String
        RecordToText = ""
        If Code = "" Then
            Exit Function
        End If
        LoadRecsIfNeedBe()

        If vatList.ContainsKey(Code) = True Then
            Dim rc = vatList.Item(Code)
            If IsNothing(rc) = False Then

                RecordToText = "Code:" + rc.Code + ", " + rc.Description + vbCrLf
                RecordToText = RecordToText + "ecSalesField:" + CStr(rc.ecSalesField) + vbCrLf
                RecordToText = RecordToText + "ecPurchasesField:" + CStr(rc.ecPurchasesField) + vbCrLf
                RecordToText = RecordToText + "taxRate:" + CStr(rc.taxRate) + vbCrLf

            End If
        End If
    End Function

    ''' <summary>
    ''' Holds scheme-level tax settings, each starting at zero, exposed through the defaults field.
    ''' </summary>
    Public Class SageLine50vatDef

        Public MODSW_VATcashAccounting As Long = 0
        Public VAT_SCHEME_FLAG As Long = 0
        Public FLAT_RATE_VAT_PERCENT As Double = 0

    End Class

    ''' <summary>
    ''' One tax code slot; Code repeats the dictionary key it is stored under.
    ''' </summary>
    Public Class SageLine50vatRec
        Public Code As String = ""
        Public Description As String = ""
        Public ecSalesField As Boolean = False
        Public ecPurchasesField As Boolean = False
        Public taxRate As Double = 0
    End Class

End Class
