' Keeps a lookup list of records in memory, indexed both by code and by id, and fills it on demand
' through the overridable LoadRecsIfNeedBe, which every lookup, validate and search method calls
' first. SearchForTyedSoFar filters that list by what the user typed and either returns a single
' match directly or shows a three-column picker dialog, whose refresh button clears the cache and
' repeats the search. A subclass loads either from a JSON cache file, when ShouldDoAReadFromCache
' finds it fresh, or from the API endpoint, and then writes the response back to the file.
' Sage200lookup groups several such entities and resets them together, and includes a country-code
' entity built on this base.
Imports System.Windows.Forms

Public Class Sage200CommonEntity

    ''' <summary>
    ''' Keyed by code with the default case-sensitive comparer; the country-code loader keeps the
    ''' first record for each code.
    ''' </summary>
    Public recListCode As New Dictionary(Of String, recordClass)   '// note, only ever holds the id and code and name fields
    Public recListID As New Dictionary(Of Long, recordClass)   '// note, only ever holds the id and code and name fields
    ''' <summary>
    ''' Once True, the country-code loader skips reloading until ResetAllCache clears it or
    ''' dataHasChanged is set.
    ''' </summary>
    Friend listRead As Boolean = False
    ''' <summary>
    ''' Serves as the API path and, with "/" replaced by "_", as part of the cache file name.
    ''' </summary>
    Friend jsonEndPoint As String = ""
    ''' <summary>
    ''' When True, SearchForTyedSoFar turns on name matching if the first typed character has a
    ''' character code above 58, which puts it past the digits and the colon.
    ''' </summary>
    Friend Search_CodeIsANumber As Boolean = False  '   // set to true to supress the exact code match code, so that anumber is assumed to be a number in the expected range
    Public Search_AllowNameSearch As Boolean = False
    Friend objName As String = ""
    Friend asyncStatus As String = "" '     // should be bute be uinint32, but not available
    Friend asyncStatusDone As Boolean = False
    ''' <summary>
    ''' When True, the cache file is bypassed and the list is reloaded even if listRead is set.
    ''' </summary>
    Friend dataHasChanged As Boolean = False
    ''' <summary>
    ''' Set by ShouldDoAReadFromCache and cacheClear; cacheWrite does nothing while it is empty.
    ''' </summary>
    Friend cacheFilename As String = ""
    ''' <summary>
    ''' The three widths are passed to SetColWidth for dialog columns 0, 1 and 2.
    ''' </summary>
    Friend Search_Col1_width As Long = 1000
    Friend Search_Col2_width As Long = 7000
    Friend Search_Col3_width As Long = 1000
    ''' <summary>
    ''' When True, search matching and the second dialog column use each record's detail instead of
    ''' its name.
    ''' </summary>
    Friend Search_BasedOnNameElseDetail As Boolean = False
    ''' <summary>
    ''' Typing exactly this value, or LookupSearchAllCode2, lists every record; the value inside
    ''' longer text forces a name search instead.
    ''' </summary>
    Public LookupSearchAllCode = "$"
    Public LookupSearchAllCode2 = " "

    '// need to be overridden

    Public Overridable Function LoadRecsIfNeedBe() As Long

    End Function

    ''' <summary>
    ''' Clearing listRead forces the next LoadRecsIfNeedBe to run again; dataHasChanged and the
    ''' cache file are left alone, so a fresh file may still be read.
    ''' </summary>
    Public Overridable Sub ResetAllCache()
        listRead = False
        recListCode.Clear()
        recListID.Clear()
        asyncStatus = ""
    End Sub


    ''' <summary>
    ''' Validates if this string is a valid code
    ''' </summary>
    ''' <param name="code"></param>
    ''' <param name="IgnoreBlank">If False (default) blank returns false. If True, ignoreblank and return true</param>
    ''' <returns></returns>
    ''' <remarks>this is from memory cache only</remarks>
    Public Function validate(code As String, Optional IgnoreBlank As Boolean = False) As Boolean

        ' A blank code passes here without loading anything.
        If IgnoreBlank And code = "" Then Return True

        LoadRecsIfNeedBe()
        Dim ret = recListCode.ContainsKey(code)
        If Not ret Then
            ' On failure the message lists at most 21 codes: i reaches 21 after the 21st key and
            ' the loop exits, so 30 valid codes show only the first 21. DataErrorText is not
            ' cleared when the code is valid.
            DataErrorText = objName & " '" & code & "' is invalid.  Valid codes are:"
            Dim i As Long = 0
            For Each kvp As KeyValuePair(Of String, recordClass) In recListCode
                If i > 0 Then
                    DataErrorText &= ", " & kvp.Key
                Else
                    DataErrorText &= kvp.Key
                End If
                i += 1
                If i > 20 Then Exit For
            Next
        End If
        Return ret

    End Function

    ''' <summary>
    ''' This and the two lookups below return "" when the key is not in the cache.
    ''' </summary>
    Public Function GetCodebyID(ID As Long) As String
        Dim ret As String = ""
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            ret = recListID(ID).code
        End If
        Return ret
    End Function

    Public Function GetNameByID(ID As Long) As String
        Dim ret As String = ""
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            ret = recListID(ID).name
        End If
        Return ret
    End Function

    Public Function getNameByCode(code As String) As String
        Dim ret As String = ""
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            ret = recListCode(code).name
        End If
        Return ret
    End Function

    ''' <summary>
    ''' gets an ID then returns the Code and the Name as code, name
    ''' </summary>
    ''' <param name="ID">ID to search for</param>
    ''' <param name="InvalidasBlank">If True, return a blank is this id doesn't look up</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetCodeAndNameByID(ID As Long, Optional InvalidasBlank As Boolean = False) As String
        LoadRecsIfNeedBe()
        Dim ret As String
        ' Gives "#INVALID" for an unknown id unless InvalidasBlank is set; for a known id it gives
        ' "code, name", for example "GB, United Kingdom".
        If InvalidasBlank Then ret = "" Else ret = "#INVALID"

        If recListID.ContainsKey(ID) Then
            With recListID(ID)
                ret = .code & ", " & .name
            End With
        End If
        Return ret
    End Function

    Public Function GetIDByName(Name As String) As Long
        If Name = "" Then Return 0
        LoadRecsIfNeedBe()
        If Name = "" Then Return 0

        ' Linear, case-sensitive scan that returns the id of the first matching name; 0 means no
        ' match.
        For Each it As KeyValuePair(Of String, recordClass) In recListCode
            If it.Value.name = Name Then Return it.Value.id
        Next
        Return 0
    End Function

    Public Function GetIDByCode(Code As String) As Long
        If Code = "" Then Return 0
        LoadRecsIfNeedBe()
        ' Exact, case-sensitive key lookup; 0 means no match.
        If recListCode.ContainsKey(Code) Then Return recListCode(Code).id

        Return 0
    End Function


    ''' <summary>
    ''' If code is empty, and TyedSoFar is two alpha characters (before, and up to two after if DoNameSearch), perform a search.. If one record is retured, exit return code, if more, display a screen of options
    ''' </summary>
    ''' <param name="TyedSoFar"></param>
    ''' <param name="andReturnCommaName"></param>
    ''' <returns>The selected code , or "" if failed</returns>
    ''' <remarks></remarks>
    Public Overridable Function SearchForTyedSoFar(ByVal TyedSoFar As String, Optional ByVal andReturnCommaName As Boolean = False, Optional ByVal WindowTitle As String = "") As String

        SearchForTyedSoFar = ""
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
        Dim IncludeAll As Boolean = False
        Dim DoNameSearch As Boolean = Search_AllowNameSearch
        ' May rewrite TyedSoFar (ByRef) and set IncludeAll or DoNameSearch; see
        ' ShouldDoAFullNameSearch.
        ShouldDoAFullNameSearch(TyedSoFar, IncludeAll, DoNameSearch)
        ' Returns "" if nothing is left to search for and the list-all code was not typed.
        If TyedSoFar = "" And Not IncludeAll Then Exit Function

        Dim fNewList As frmDisplayList3Col

        ' Repeats only when the user presses refresh in the dialog, after the cache has been
        ' reset.
        Do
            LoadRecsIfNeedBe()

            fNewList = New frmDisplayList3Col
            fNewList.ListViewBox.Items.Clear()

            If TyedSoFar <> "" Then
                Dim Char1 = Microsoft.VisualBasic.Left(TyedSoFar, 1)
                If Asc(Char1) > 58 And Search_CodeIsANumber Then DoNameSearch = True
            End If
            ' Search_AllowNameSearch forces name matching on every pass, so prefix-only matching
            ' happens only when neither setting switches it on.
            If Search_AllowNameSearch Then DoNameSearch = True


            Dim NewLVitem As ListViewItem
            Dim thisName As String = ""
            Dim thisDetail As String = ""
            Dim countFound As Long = 0
            Dim returnedValue As String = ""

            ' Codes match on a case-insensitive prefix; with name search, a name containing the
            ' text anywhere also matches, so typing "ki" finds name "United Kingdom" even though
            ' its code "GB" does not start with "KI".
            Dim keyLength As Integer = Len(TyedSoFar)
            Dim TyedSoFarUCase As String = UCase(TyedSoFar)
            Dim idx As String = ""

            For Each kvp As KeyValuePair(Of String, recordClass) In recListCode

                idx = ""
                ' Records with an empty code are never listed.
                If kvp.Key <> "" Then
                    If Search_BasedOnNameElseDetail Then
                        thisName = kvp.Value.detail
                    Else
                        thisName = kvp.Value.name
                    End If

                    Dim FoundThis As Boolean = False

                    If IncludeAll Then
                        FoundThis = True
                    Else
                        If DoNameSearch Then
                            If Left(UCase(kvp.Key), keyLength) = TyedSoFarUCase Or UCase(thisName).Contains(TyedSoFarUCase) Then FoundThis = True
                        Else
                            If Left(UCase(kvp.Key), keyLength) = TyedSoFarUCase Then FoundThis = True
                        End If
                    End If

                    If FoundThis Then '// add it to the display list
                        ' The first match is remembered and preselected, so a single match can be
                        ' returned without showing the dialog.
                        If countFound = 0 Then returnedValue = kvp.Key
                        NewLVitem = New ListViewItem
                        NewLVitem.Text = kvp.Key
                        If countFound = 0 Then NewLVitem.Selected = True
                        NewLVitem.SubItems.Add(thisName)

                        fNewList.ListViewBox.Items.Add(NewLVitem)
                        countFound += 1
                    End If

                End If
            Next

            ' Exactly one match is returned as the code, or as "code, name" when
            ' andReturnCommaName is set.
            If countFound = 1 Then '// found exact, no need for screen
                If andReturnCommaName Then
                    SearchForTyedSoFar = returnedValue & ", " & getNameByCode(returnedValue)
                Else
                    SearchForTyedSoFar = returnedValue
                End If
                Exit Function
            End If

            ' No matches returns "" without showing the dialog.
            If countFound <= 0 Then Exit Function

            fNewList.Text = WindowTitle
            fNewList.SetColWidth(0, "", Search_Col1_width)
            fNewList.SetColWidth(1, "", Search_Col2_width)
            fNewList.SetColWidth(2, "", Search_Col3_width)
            fNewList.enableRefresh()

            Dim diagAns = fNewList.ShowDialog()

            ' Leaving the loop keeps the last dialog, so its retOk and ret_Code can be read below.
            If Not fNewList.retRefresh Then Exit Do

            ' Clears listRead so that LoadRecsIfNeedBe at the top of the loop reads the data
            ' again.
            ResetAllCache()  ' ' so that if refresh, we reread the data

        Loop


        If fNewList.retOk Then
            SearchForTyedSoFar = fNewList.ret_Code
            If andReturnCommaName Then SearchForTyedSoFar = SearchForTyedSoFar & ", " & getNameByCode(SearchForTyedSoFar)
        End If

    End Function

    ''' <summary>
    ''' The order matters: the list-all check runs before trimming, so a lone " " lists everything
    ''' and then becomes "". "$" becomes "" with name search on; "ab$" becomes "ab" with name search
    ''' on; " ab" becomes "ab" with name search on; "ab " only loses its trailing space.
    ''' </summary>
    Public Sub ShouldDoAFullNameSearch(ByRef TyedSoFar As String, ByRef IncludeAll As Boolean, ByRef DoNameSearch As Boolean)
        If InStr(TyedSoFar, ",", CompareMethod.Text) > 0 Then
            ' Text containing a comma is replaced by the result of Tools.Text.ExtractCode with ","
            ' as the separator.
            TyedSoFar = Tools.Text.ExtractCode(TyedSoFar, False, ",")
        End If
        If TyedSoFar = LookupSearchAllCode Or TyedSoFar = LookupSearchAllCode2 Then IncludeAll = True
        If Microsoft.VisualBasic.Right(TyedSoFar, 1) = " " Then TyedSoFar = Microsoft.VisualBasic.Left(TyedSoFar, Len(TyedSoFar) - 1)
        If InStr(TyedSoFar, LookupSearchAllCode, CompareMethod.Text) > 0 Then
            TyedSoFar = TyedSoFar.Replace(LookupSearchAllCode, "")
            DoNameSearch = True
        End If
        If Microsoft.VisualBasic.Left(TyedSoFar, 1) = LookupSearchAllCode2 Then
            TyedSoFar = Microsoft.VisualBasic.Right(TyedSoFar, Len(TyedSoFar) - 1)
            DoNameSearch = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the load synchronously and records the count in asyncStatus; the returned task is
    ''' already complete with 0.
    ''' </summary>
    Private Function LoadRecsIfNeedBeAsync() As Task(Of Long)
        asyncStatus = "Read " & LoadRecsIfNeedBe() & " recs"
        Return Task.FromResult(0L)
    End Function

    Public Function getAsyncStatusTxt() As String
        getAsyncStatusTxt = asyncStatus
    End Function
    Public Function getAsyncStatusDone() As Boolean
        getAsyncStatusDone = asyncStatusDone
    End Function

    ''' <summary>
    ''' Callers poll getAsyncStatusTxt and getAsyncStatusDone: the status goes from "Getting from
    ''' Server" to "Read N recs", then the done flag is set.
    ''' </summary>
    Public Async Function asyncReadAll() As Task(Of Boolean)
        ResetAllCache()
        asyncStatusDone = False
        asyncStatus = "Getting from Server"
        Dim recsRead As Long = Await LoadRecsIfNeedBeAsync()
        asyncStatusDone = True
    End Function


#Region "cache pool support"
    ''' <summary>
    ''' ReadFileToText fills the result through its ByRef argument, which starts as "".
    ''' </summary>
    Friend Function cacheRead() As String
        cacheRead = ""
        tools.file.ReadFileToText(cacheFilename, cacheRead)
    End Function
    Friend Sub cacheWrite(json As String)
        ' Writes go to the path last computed by ShouldDoAReadFromCache or cacheClear.
        If cacheFilename = "" Then Exit Sub
        tools.file.WriteTextToFile(cacheFilename, json, -1)
    End Sub
    ''' <summary>
    ''' Returns True only when the cache file exists and is younger than cacheInxMins minutes. A
    ''' data change, a blank cache folder or an exception returns False, which sends the loader to
    ''' the API.
    ''' </summary>
    Friend Function ShouldDoAReadFromCache() As Boolean
        ShouldDoAReadFromCache = False

        If dataHasChanged Then Exit Function
        If cacheFolder = "" Then Exit Function

        ' A missing file keeps this 1900 date, so the age check fails and the API is used.
        Dim fileModified As Date = DateSerial(1900, 1, 1)
        cacheFilename = getCacheFilename()

        Try
            ' Creating the folder here lets a later cacheWrite succeed.
            If Not My.Computer.FileSystem.DirectoryExists(cacheFolder) Then My.Computer.FileSystem.CreateDirectory(cacheFolder)
            If My.Computer.FileSystem.FileExists(cacheFilename) Then
                fileModified = My.Computer.FileSystem.GetFileInfo(cacheFilename).LastWriteTime
            End If
            ' Age is in whole minutes from the last write time; younger than cacheInxMins means
            ' read from the file.
            If DateAndTime.DateDiff(DateInterval.Minute, fileModified, Now) < cacheInxMins Then Return True
        Catch ex As Exception
            DataErrorText = "Could not access cache folder " & cacheFolder
        End Try

    End Function

    ''' <summary>
    ''' Deleting the file makes the next ShouldDoAReadFromCache fall back to the 1900 date and
    ''' return False.
    ''' </summary>
    Friend Sub cacheClear()
        '// remove the file
        cacheFilename = getCacheFilename()
        If My.Computer.FileSystem.FileExists(cacheFilename) Then My.Computer.FileSystem.DeleteFile(cacheFilename)

    End Sub

    Private Function getCacheFilename()
        ' For endpoint "v1/country_codes" this gives
        ' cacheFolder\<current_OLECode>_v1_country_codes.json.
        Return cacheFolder & "\" & current_OLECode & "_" & jsonEndPoint.Replace("/", "_") & ".json"
    End Function


    Friend Function ShouldDoAWriteToCache() As Boolean
        ' Every non-empty API response is written to the cache.
        Return True
    End Function
#End Region


    ''' <summary>
    ''' One cached row; obj holds the full deserialized object for callers that need more than id,
    ''' code and name.
    ''' </summary>
    Public Class recordClass
        Public id As Long = 0
        Public name As String = ""
        Public code As String = ""
        Public detail As String = ""
        Public obj As Object = Nothing
    End Class
End Class

''' <summary>
''' Holds only endpoint, name and column-width settings plus search-type enums; ResetAllCache is an
''' empty override point.
''' </summary>
Public Class Sage200CommonEntityBig

    Friend jsonEndPoint As String = ""
    Friend objName As String = ""

    Public Enum custSuppSearchTypes
        id = 1
        code = 2
        shortname = 3
    End Enum

    Public Enum stockSearchTypes
        id = 1
        code = 2
    End Enum


    Friend Search_Col1_width As Long = 1000
    Friend Search_Col2_width As Long = 7000
    Friend Search_Col3_width As Long = 1000


    Public Overridable Sub ResetAllCache()

    End Sub

End Class

''' <summary>
''' should have extra structure ommited
''' </summary>
''' <remarks></remarks>
Public Class Sage200lookup

    ''' <summary>
    ''' Each entity keeps its own cache, and all of them are cleared by ResetAllCache at the end of
    ''' this class.
    ''' </summary>
    Public vat As New SageLine200vat
    Public currency As New SageLine200currency
    Public country_codes As New SageLine200country_codes

    Public Class SageLine200country_codes
        Inherits Sage200CommonEntity

        Public Sub New()
            objName = "Country Codes"
            jsonEndPoint = "v1/country_codes"
            Search_CodeIsANumber = False
            Search_AllowNameSearch = True

            Search_Col1_width = 100
            Search_Col2_width = 1000
            ' A width of 0 gives the third dialog column no width.
            Search_Col3_width = 0
        End Sub

        Public Overrides Sub ResetAllCache()
            MyBase.ResetAllCache()
        End Sub


        Public Overrides Function LoadRecsIfNeedBe() As Long

            '// note, only the very basic attributes only are returned, as this is used in search boxes.
            DataErrorText = ""
            Dim ret As Long = 0

            ' Returns 0 and leaves the lists unchanged when they are already loaded and unchanged.
            If listRead And Not dataHasChanged Then Exit Function


            Dim ctr As Long = 0
            ' The lists are cleared before the read, so after a failure they stay empty while
            ' listRead still becomes True, and no retry happens until a reset.
            recListCode.Clear()
            recListID.Clear()

            Try
                Dim json = "" '    ' holder for json read data
                ' Reads the file when it is fresh; otherwise reads from the API and caches a
                ' non-empty response.
                If ShouldDoAReadFromCache() Then
                    json = cacheRead()
                Else

                    checkCreateAPIClient()
                    json = apiClient.Get(jsonEndPoint)
                    If ShouldDoAWriteToCache() And json <> "" Then cacheWrite(json)
                End If

                If json <> "" Then
                    Dim data = Newtonsoft.Json.JsonConvert.DeserializeObject(Of IEnumerable(Of country_codes))(json)
                    For Each it In data
                        ' Rows with a blank name are neither stored nor counted.
                        If it.name <> "" Then
                            Dim rec As New recordClass
                            rec.id = it.id
                            rec.code = it.code
                            rec.name = it.name
                            rec.obj = it
                            ' For a duplicate code or id, the first record is kept in that
                            ' dictionary, but ctr still counts the duplicate.
                            If Not recListCode.ContainsKey(rec.code) Then recListCode.Add(rec.code, rec)
                            If Not recListID.ContainsKey(rec.id) Then recListID.Add(rec.id, rec)
                            ctr += 1
                        End If
                    Next
                    ' Cleared only after a non-empty response has been processed.
                    dataHasChanged = False
                End If

            Catch ex As AggregateException
                HandleAggregateException(ex)
            Catch ex As APIClientLibrary.APIClientException
                HandleAPIClientException(ex)
            Catch ex As Exception
                DataErrorText = ex.Message
            End Try

            listRead = True
            Return ctr

        End Function

        ''' <summary>
        ''' Deserialization target for the endpoint; only id, code and name are copied into
        ''' recordClass, and the whole object is kept in obj.
        ''' </summary>
        Public Class country_codes
            Public Property id As Long
            Public Property code As String
            Public Property name As String
            Public Property eu_member As Boolean
            Public Property date_time_updated As Date
        End Class

    End Class

    Public Enum trader_transaction_types
        TradingAccountEntryTypeDeletedRecord = 0    ' Item deleted
        TradingAccountEntryTypePurchasePaymentSalesReceipt = 1  ' Purchase payment or sales receipt
        TradingAccountEntryTypePurchaseReceiptSalesPayment = 2  ' Purchase receipt or sales payment
        TradingAccountEntryTypeNOTUSED = 3  ' Old bank transfer item, discontinued
        TradingAccountEntryTypeInvoice = 4  ' Invoice 
        TradingAccountEntryTypeCreditNote = 5   ' Credit note
        TradingAccountEntryTypeOpeningBalanceInvoice = 6    ' Opening balance invoice
        TradingAccountEntryTypeOpeningBalanceCreditNote = 7 ' Opening balance credit note
    End Enum


    Public Sub ResetAllCache()
        vat.ResetAllCache()
        currency.ResetAllCache()
        country_codes.ResetAllCache()
    End Sub
End Class
