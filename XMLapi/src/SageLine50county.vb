''' <summary>
''' Caches the accounts country table in a dictionary keyed by country code and answers validation,
''' name, EU-membership and text lookups from it. Every lookup calls LoadRecsIfNeedBe first, which
''' fills the dictionary only when it is empty, so ResetAllCache makes the next call re-read the
''' table. SearchForTyedSoFar filters the cache by typed text and either returns a single match or
''' lets the user pick from a list form.
''' </summary>
Public Class SageLine50county

    Dim ows As Object
    Sub New(ByRef w As Object)
        ows = w
    End Sub
    ''' <summary>
    ''' Clearing is the only reset needed, because LoadRecsIfNeedBe treats an empty dictionary as
    ''' not yet loaded.
    ''' </summary>
    Public Sub ResetAllCache()
        Me.recList.Clear()
    End Sub

    ''' <summary>
    ''' Writes one row per cached country in dictionary order, using the acc export formats, and
    ''' returns the row count.
    ''' </summary>
    Public Function exportToCSV(ByVal filename As String) As Long
        LoadRecsIfNeedBe()
        Dim csv As New csvExportClass(filename, acc.exportFormat_dp, acc.exportFormat_True, acc.exportFormat_False, acc.exportFormat_Date)
        Dim ctr As Long = 0

        csv.appendTitles("code,Name,euMemeber,VATFormat")

        For Each kvp As KeyValuePair(Of String, SageLine50county.SageLine50currencyRec) In Me.recList
            With kvp.Value
                csv.appendLineData(.Code)
                csv.appendLineData(.Name)
                csv.appendLineData(.euMemeber)
                csv.appendLineData(.VATFormat)
                csv.finishedLine()
            End With
            ctr += 1
        Next
        csv.save()
        csv = Nothing
        Return ctr
    End Function

    ''' <summary>
    ''' Cached copy of one country row; euMemeber holds the raw EU_MEMBER value, which the getters
    ''' read as member when nonzero.
    ''' </summary>
    Public Class SageLine50currencyRec
        Public Code As String = ""
        Public Name As String = ""
        Public euMemeber As Long = 0
        Public VATFormat As String = ""
        Public Function RecordToText() As String
            RecordToText = "Code:" & Code & " " & Name & vbCrLf
            RecordToText &= "euMemeber:" & euMemeber & vbCrLf
            RecordToText &= "VATFormat:" & VATFormat & vbCrLf
        End Function
    End Class

    Public recList As New Dictionary(Of String, SageLine50county.SageLine50currencyRec)

    ''' <summary>
    ''' Returns True when CellValue is a cached code key; otherwise DataErrorText is replaced with
    ''' the message plus every code joined by ", ", e.g. codes GB and FR give "...Valid codes
    ''' are:GB, FR".
    ''' </summary>
    Public Function validate(ByVal CellValue As String, ByRef DataErrorText As String) As Boolean
        LoadRecsIfNeedBe()

        ' first check if ID exists
        Dim ok As Boolean = recList.ContainsKey(CellValue)
        If Not ok Then
            DataErrorText = "Country code is invalid.  Valid codes are:"
            Dim ctr As Long = 0
            For Each kvp As KeyValuePair(Of String, SageLine50county.SageLine50currencyRec) In Me.recList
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

    ''' <summary>
    ''' Bypasses the cache and loads a live country object through the handle; returns Nothing for
    ''' an empty code or when Load reports failure.
    ''' </summary>
    Public Function getObj(ByVal Code As String) As Object
        Dim c As Object = Nothing
        If Code = "" Then Exit Function

        Dim n As Object = ows.CreateCountry
        If n.Load(Code) Then c = n
        n = Nothing
        Return c
    End Function

    Public Function GetName(ByVal code As String) As String
        GetName = "#INVALID"
        LoadRecsIfNeedBe()

        If Me.recList.ContainsKey(code) = True Then
            Dim p As SageLine50county.SageLine50currencyRec = Me.recList(code)
            If Not IsNothing(p) Then
                GetName = p.Name
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True only for a cached code whose euMemeber is nonzero, and False for unknown codes.
    ''' </summary>
    Public Function GetECflg(ByVal code As String) As Boolean
        GetECflg = False
        LoadRecsIfNeedBe()
        If Me.recList.ContainsKey(code) Then
            Dim p As SageLine50county.SageLine50currencyRec = Me.recList(code)
            Return Not IsNothing(p) AndAlso p.euMemeber <> 0
        End If
    End Function


    Public Function GeteuMemeber(ByVal code As String) As Boolean
        GeteuMemeber = False
        LoadRecsIfNeedBe()
        If Me.recList.ContainsKey(code) Then
            Dim p As SageLine50county.SageLine50currencyRec = Me.recList(code)
            If Not IsNothing(p) Then
                ' The Long converts implicitly to Boolean here, so any nonzero value, not only 1,
                ' counts as a member.
                If p.euMemeber Then GeteuMemeber = True
            End If
        End If
    End Function

    Public Function RecordToText(ByVal code) As String
        RecordToText = ""
        LoadRecsIfNeedBe()
        If Me.recList.ContainsKey(code) = True Then
            Dim p As SageLine50county.SageLine50currencyRec = Me.recList(code)
            If Not IsNothing(p) Then RecordToText = p.RecordToText()
        End If
    End Function

    Private Sub LoadRecsIfNeedBe()
        ' An empty dictionary means not loaded, so a table with no named rows is re-read on each
        ' call.
        If Me.recList.Count > 0 Then Exit Sub
        ' we have probably already loaded 
        Dim tbl As Object = ows.CreateObject("CountryCodeData")
        Dim ctr As Long = 0
        tbl.MoveFirst()
        Dim flds = tbl.Fields

        Do
            Dim nme As String = flds.Item("COUNTRY_NAME").Value
            Dim code As String = flds.Item("COUNTRY_CODE").Value

            ' Rows with a blank name are skipped; a repeated code would make Dictionary.Add throw
            ' and stop the load.
            If nme <> "" Then
                Dim n As New SageLine50county.SageLine50currencyRec
                With n
                    .Name = nme
                    .Code = code
                    .euMemeber = tbl.Fields.Item("EU_MEMBER").Value
                    ' The VAT format column name depends on the accounts application version: 18
                    ' or later reads VAT_FORMAT, earlier versions VAT_FORMAT_1.
                    If Globals.acc.AccountsAppVersion >= 18 Then
                        .VATFormat = tbl.Fields.Item("VAT_FORMAT").Value
                    Else
                        .VATFormat = tbl.Fields.Item("VAT_FORMAT_1").Value
                    End If
                End With
                recList.Add(code, n)
            End If

        Loop Until Not tbl.MoveNext()
        flds = Nothing
        tbl = Nothing
    End Sub

    ''' <summary>
    ''' Returns the chosen code, or "" when nothing matches or the user cancels; with
    ''' andReturnCommaName the name is appended, e.g. "FR, France". When DoFullNameSearch is True
    ''' after the settings call, every record is listed.
    ''' </summary>
    Public Function SearchForTyedSoFar(ByVal LookupInFilterRow As Boolean, ByVal TyedSoFar As String, ByVal WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False) As String
        SearchForTyedSoFar = ""
        Dim DoFullNameSearch, searchAllFields As Boolean
        DoFullNameSearch = False
        searchAllFields = False


        settings.ShouldDoAFullNameSearch(TyedSoFar, DoFullNameSearch, searchAllFields)
        ' Empty text with no full search returns at once, before the table is loaded.
        If TyedSoFar = "" And DoFullNameSearch = False Then Exit Function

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
        For Each kvp As KeyValuePair(Of String, SageLine50county.SageLine50currencyRec) In Me.recList
            Dim FoundItem As String = ""
            nme = kvp.Value.Name
            Dim WeFoundIt As Boolean = False
            If DoFullNameSearch Then
                WeFoundIt = True
            Else
                ' Matches when the key starts with the upper-cased text, compared
                ' case-sensitively, or the name contains it ignoring case; e.g. typed "fr" becomes
                ' "FR" and matches key "FR" and name "Africa".
                If Left(kvp.Key, ln) = us Or InStr(UCase(nme), us, CompareMethod.Text) > 0 Then WeFoundIt = True
            End If
            If WeFoundIt Then
                If curCode = 0 Then firstCode = kvp.Key
                itmX = New ListViewItem
                itmX.Text = kvp.Key
                If curCode = 0 Then itmX.Selected = True

                itmX.SubItems.Add(nme)
                f.ListViewBox.Items.Add(itmX)
                curCode += 1
            End If
        Next kvp
        ' One match returns without showing the form; two or more open the dialog titled
        ' WindowTitle; none leaves the result "".
        If curCode = 1 Then
            If andReturnCommaName Then
                SearchForTyedSoFar = firstCode & ", " & GetName(firstCode)
            Else
                SearchForTyedSoFar = firstCode
            End If

        ElseIf curCode > 0 Then
            f.Text = WindowTitle
            Dim dr As Windows.Forms.DialogResult = f.ShowDialog()
            If f.retOk Then
                SearchForTyedSoFar = f.ret_Code
                If andReturnCommaName Then SearchForTyedSoFar &= ", " & GetName(SearchForTyedSoFar)
            End If
        End If
        f.Dispose()
        f = Nothing
    End Function
End Class
