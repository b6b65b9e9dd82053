' Loads currencies from v1/currencies or the cache and indexes them by ID and by ISO code text.
' Each record keeps its deserialized currencies object so callers get the full record back. The
' ISO code comes from a private SageLine200currencyISOCode instance that loads its own list, so
' the currency lookups depend on that second entity and ResetAllCache clears both. GetRecByID and
' getRecByCode each call LoadRecsIfNeedBe first and return Nothing when the key is absent.
Imports Newtonsoft.Json

Public Class SageLine200currency
    Inherits Sage200CommonEntity

    ''' <summary>
    ''' Each currency instance owns its own ISO code loader, used only to turn currency_iso_code_id
    ''' into the code string stored as the record's code.
    ''' </summary>
    Private currencyISOCode As New SageLine200currencyISOCode

    Public Class currencies
        Public Property id As Long
        Public Property code As Long
        Public Property symbol As String
        Public Property name As String
        Public Property core_currency_rate As Double
        Public Property euro_currency_rate As Double
        Public Property currency_iso_code_id As Long
        Public Property is_base_currency As Boolean
        Public Property is_euro_currency As Boolean
        Public Property date_time_updated As Date
    End Class

    Public Sub New()
        objName = "Currencies"
        jsonEndPoint = "v1/currencies"
        Search_CodeIsANumber = False ' This makes sure thata search will use an alphabetical search first
        Search_AllowNameSearch = True
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        ' Resets the ISO code entity's cache along with this one, so both are cleared together.
        currencyISOCode.ResetAllCache()
    End Sub

    Public Function GetRecByID(ID As Long) As currencies
        LoadRecsIfNeedBe()
        ' obj holds the currencies object stored during loading, returned here as that type.
        If recListID.ContainsKey(ID) Then Return recListID(ID).obj

        Return Nothing
    End Function

    Public Function getRecByCode(code As String) As currencies
        LoadRecsIfNeedBe()

        ' The key is the ISO code text, not the numeric code property of the currency.
        If recListCode.ContainsKey(code) Then Return recListCode(code).obj
        Return Nothing
    End Function

    Public Overrides Function LoadRecsIfNeedBe() As Long
        Dim noRecs As Long = 0
        Dim tmp As String
        Dim objRec As recordClass
        Dim myResponse As IEnumerable(Of currencies)
        Dim recIDX As Long

        globalsStuff.DataErrorText = ""

        If (listRead = True) And (dataHasChanged = False) Then Return 0

        recIDX = 0

        recListCode.Clear()
        recListID.Clear()

        Try
            tmp = ""
            If ShouldDoAReadFromCache() Then
                tmp = cacheRead()
            Else
                globalsStuff.checkCreateAPIClient()

                ' ***************************************************************
                ' *** This does the call against the SageClient library      ****
                ' ***************************************************************
                tmp = globalsStuff.apiClient.Get(jsonEndPoint)

                ' Only cache if the result from sage is not ""
                If ShouldDoAWriteToCache() And (tmp <> "") Then cacheWrite(tmp)
            End If

            ' Now convert this json string into a record(s)
            If tmp <> "" Then
                myResponse = JsonConvert.DeserializeObject(Of IEnumerable(Of currencies))(tmp)

                For Each itm In myResponse
                    ' Currencies with an empty symbol are skipped and not counted; under Visual
                    ' Basic string comparison a Nothing symbol also equals "" and is skipped.
                    If itm.symbol <> "" Then
                        ' We only really need these particular properies.
                        objRec = New recordClass
                        objRec.id = itm.id
                        ' The lookup is by ISO code ID, so two currencies sharing an ISO code keep
                        ' only the first under that code, though both stay in the ID table.
                        objRec.code = currencyISOCode.GetCodebyID(itm.currency_iso_code_id)
                        objRec.name = itm.name
                        objRec.obj = itm

                        If Not recListCode.ContainsKey(objRec.code) Then recListCode.Add(objRec.code, objRec)
                        If Not recListID.ContainsKey(objRec.id) Then recListID.Add(objRec.id, objRec)
                        noRecs += 1
                    End If
                Next

                ' Reset only when text was received; an empty result leaves dataHasChanged as it
                ' was.
                dataHasChanged = False
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex2 As APIClientLibrary.APIClientException
            globalsStuff.HandleAPIClientException(ex2)
        Catch ex3 As Exception
            globalsStuff.DataErrorText = ex3.Message
        End Try
        listRead = True

        Return noRecs
    End Function

End Class
