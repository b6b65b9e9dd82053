' Loads the general-ledger nominal codes from the Sage 200 API or a local cache, keeps only active
' posting accounts, and tags each one as profit-and-loss or other using the report-category
' lookup. The loaded codes are indexed by code and by ID in the two dictionaries inherited from
' Sage200CommonEntity. GetRecByID, getRecByCode and the filtered search each call LoadRecsIfNeedBe
' first, so data is loaded on demand. The search builds a pick list of codes that match the typed
' text and a report type, and returns directly when exactly one matches. Otherwise it shows a
' dialog whose refresh option clears the caches and repeats the search.
Imports APIClientLibrary
Imports Newtonsoft.Json


Public Class SageLine200gl
    Inherits Sage200CommonEntity 'gives us all the common functions
    ''' <summary>
    ''' Supplies the report type for each loaded nominal through nominal_report_categories, and is
    ''' reset together with this entity.
    ''' </summary>
    Public lookup As New SageLine200glLookup

    ''' <summary>
    ''' Sets up the shared entity behaviour: the endpoint read on load, codes treated as text rather
    ''' than numbers, name searches allowed, and the pick-list column widths, with the third column
    ''' at zero width.
    ''' </summary>
    Sub New()
        MyBase.New()

        objName = "Nominal Code"
        jsonEndPoint = "v1/nominal_codes"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True

        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        lookup.ResetAllCache()
    End Sub

    ''' <summary>
    ''' Shape of one nominal as deserialized from the endpoint's JSON; the last two properties are
    ''' overwritten during load from the report-category lookup.
    ''' </summary>
    Public Class nominal_codes
        Public Property id As Long
        Public Property name As String
        Public Property reference As String
        Public Property cost_centre_id As Long
        Public Property cost_centre_code As String
        Public Property department_id As Long
        Public Property department_code As String
        Public Property nominal_account_type As String
        Public Property account_status_type As String
        Public Property report_category_id As Long
        Public Property display_balances_in_selection_list As Boolean
        Public Property date_time_updated As Date
        Public Property account_report_type As String = ""
        Public Property account_report_typeEnum As SageLine200gl.NominalType

    End Class
    ''' <summary>
    ''' Load only ever assigns PL or other to a nominal.
    ''' </summary>
    Public Enum NominalType
        BL = 0
        PL = 1
        other = 3
    End Enum
    ''' <summary>
    ''' Both getters load first if needed and return Nothing when no kept nominal has that id or
    ''' reference.
    ''' </summary>
    Public Function GetRecByID(ID As Long) As SageLine200gl.nominal_codes
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return recListID(ID).obj
        Else
            Return Nothing
        End If
    End Function
    Public Function getRecByCode(code As String) As SageLine200gl.nominal_codes
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return recListCode(code).obj
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Rebuilds both dictionaries and returns how many nominals were kept. It returns 0 without
    ''' reloading when a load has already happened and no change is flagged.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe() As Long

        DataErrorText = ""
        LoadRecsIfNeedBe = 0
        If listRead And Not dataHasChanged Then
            Exit Function
        End If

        Dim CNT As Long = 0
        ' Clearing first means the dictionaries only ever hold the result of this one read.
        recListCode.Clear()
        recListID.Clear()
        Try
            Dim apiResp As String = ""

            If ShouldDoAReadFromCache() Then
                apiResp = cacheRead()
            Else
                checkCreateAPIClient()
                ' The raw response text is what gets cached, so a later cache read is parsed
                ' exactly like this API response.
                apiResp = apiClient.Get(jsonEndPoint & "?$expand=department")
                If ShouldDoAWriteToCache() And apiResp <> "" Then
                    cacheWrite(apiResp)
                End If
            End If
            If apiResp <> "" Then
                'NB: code for a "get" collection of records
                Dim recs As IEnumerable(Of nominal_codes) = JsonConvert.DeserializeObject(Of IEnumerable(Of SageLine200gl.nominal_codes))(apiResp)
                For Each rec As nominal_codes In recs
                    With rec
                        ' Only posting accounts that are active and have a reference are kept; all
                        ' others are skipped and not counted.
                        If .reference <> "" And .nominal_account_type = "NominalAccountTypePosting" And .account_status_type = "AccountStatusActive" Then 'only want active nominals
                            Dim cacheRecord As New recordClass
                            cacheRecord.id = .id
                            cacheRecord.code = .reference
                            cacheRecord.name = .name

                            .account_report_type = lookup.nominal_report_categories.GetRecByID(.report_category_id).account_report_type ' need to go and get the account_report_type from the reports endpount for this nominal

                            ' Example: a category type of "ProfitLoss" tags the nominal PL; any
                            ' other value, including an empty one, tags it other.
                            Select Case .account_report_type
                                Case "ProfitLoss"
                                    .account_report_typeEnum = NominalType.PL
                                Case Else
                                    .account_report_typeEnum = NominalType.other
                            End Select
                            cacheRecord.obj = rec
                            ' When two kept nominals share a reference or an id, the first one
                            ' read stays in that index, but both are counted.
                            If Not recListCode.ContainsKey(cacheRecord.code) Then
                                recListCode.Add(cacheRecord.code, cacheRecord)
                            End If
                            If Not recListID.ContainsKey(cacheRecord.id) Then
                                recListID.Add(cacheRecord.id, cacheRecord)
                            End If
                            CNT += 1
                        End If
                    End With
                Next
                dataHasChanged = False
            End If
        Catch ex2 As AggregateException
            HandleAggregateException(ex2)
        Catch ex1 As APIClientException
            HandleAPIClientException(ex1)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try
        ' Set even after an error, so the next call returns at once unless dataHasChanged is set.
        listRead = True
        Return CNT
    End Function


''' <summary>
''' Returns the chosen code, optionally followed by ", " and its name. It returns an empty string
''' when nothing matches or the dialog is closed without OK.
''' </summary>
Public Function SearchForTyedSoFarWithFilter(TyedSoFar As String, account_report_typeEnum As NominalType, Optional andReturnCommaName As Boolean = False, Optional WindowTitle As String = "") As String
    SearchForTyedSoFarWithFilter = ""
    If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
    Dim resultSingle As String = ""
    Dim allNumeric As Boolean = False
    Dim searchForFirstOnly As Boolean = Search_AllowNameSearch
    ShouldDoAFullNameSearch(TyedSoFar, allNumeric, searchForFirstOnly)    'use this!!!
    If TyedSoFar = "" And allNumeric = False Then
        Exit Function
    End If

    Dim frm As frmDisplayList3Col
    ' Loops only so that a refresh from the dialog can reload the data and rebuild the list; every
    ' other outcome leaves the loop.
    While True
        LoadRecsIfNeedBe()
        frm = New frmDisplayList3Col
        frm.ListViewBox.Items.Clear()
        If TyedSoFar <> "" Then 'blank or not numeric - do full name search
            Dim strngPos1 As String = Left(TyedSoFar, 1)
            If Asc(strngPos1) > 58 And Search_CodeIsANumber Then 'its a letter or a name seach - only force full name search if its a number OR defined as search string only
                searchForFirstOnly = True
            End If
        End If
        ' With Search_AllowNameSearch as the constructor sets it, typed text matches either a code
        ' prefix or the name text.
        If Search_AllowNameSearch Then searchForFirstOnly = True    'allowed name search - so force it!


        Dim Li As ListViewItem
        Dim resultDetail As String = ""
        Dim codeFnd As Long = 0
        Dim OnlycodeFnd As String = ""
        Dim ln As Integer = Len(TyedSoFar)

        Dim TyedSoFarU As String = UCase(TyedSoFar)
        For Each kvp As KeyValuePair(Of String, recordClass) In recListCode
            Dim readCriteria As String = ""
            If kvp.Key <> "" Then

                If Search_BasedOnNameElseDetail Then
                    resultDetail = kvp.Value.detail
                Else
                    resultDetail = kvp.Value.name
                End If
                Dim sel As Boolean = False
                If (allNumeric) Then
                    sel = True
                Else
                    If searchForFirstOnly Then
                        ' Example: "sal" becomes "SAL" and selects any code starting with SAL, or
                        ' any code whose text contains SAL, such as code 4000 named "Sales".
                        If Left(UCase(kvp.Key), ln) = TyedSoFarU Or UCase(resultDetail).Contains(TyedSoFarU) Then  'compare to the uper case of the text in the box usinf the length of the text in the box
                            sel = True
                        End If
                    Else
                        If Left(UCase(kvp.Key), ln) = TyedSoFarU Then  'compare to the uper case of the text in the box usinf the length of the text in the box
                            sel = True
                        End If
                    End If
                End If
                If sel Then
                    ' The report-type filter runs after the text match, so a code whose text
                    ' matches but whose type differs is left out.
                    If account_report_typeEnum <> kvp.Value.obj.account_report_typeEnum Then
                        sel = False
                    End If
                End If
                If sel Then
                    If codeFnd = 0 Then OnlycodeFnd = kvp.Key
                    Li = New ListViewItem()
                    Li.Text = kvp.Key
                    If codeFnd = 0 Then Li.Selected = True
                    Li.SubItems.Add(resultDetail)

                    frm.ListViewBox.Items.Add(Li)
                    codeFnd += 1
                End If
            End If
        Next
        ' Example: if "40" matches only code 4000, the method returns "4000" (or "4000, " plus its
        ' name) without showing the dialog.
        If codeFnd = 1 Then     'only 1 found.... so return this 
            If andReturnCommaName Then
                SearchForTyedSoFarWithFilter = OnlycodeFnd & ", " & getNameByCode(OnlycodeFnd)
            Else
                SearchForTyedSoFarWithFilter = OnlycodeFnd
            End If
            Exit While
        ElseIf codeFnd > 0 Then
            frm.Text = WindowTitle
            frm.SetColWidth(0, "", Search_Col1_width)
            frm.SetColWidth(1, "", Search_Col2_width)
            frm.SetColWidth(2, "", Search_Col3_width)
            frm.enableRefresh()
            Dim res As DialogResult = frm.ShowDialog()
            ' Any close other than refresh ends the search, and only an OK close sets the result.
            If frm.retRefresh = False Then
                If frm.retOk Then
                    SearchForTyedSoFarWithFilter = frm.ret_Code
                    If andReturnCommaName Then
                        SearchForTyedSoFarWithFilter &= ", " & getNameByCode(SearchForTyedSoFarWithFilter)
                    End If
                End If
                Exit While
            End If
            ' Refresh was chosen: this form and every cache are dropped so that the next pass
            ' reloads.
            frm.Dispose()
            ResetAllCache()
        Else
            Exit While                    'nothing found!
        End If
    End While
    frm.Dispose()
    frm = Nothing
End Function

End Class
