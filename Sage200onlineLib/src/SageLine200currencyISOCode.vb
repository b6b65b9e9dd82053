' Loads the ISO currency code list from v1/currency_iso_codes or the cache and indexes it by ID
' only. That is the form SageLine200currency needs to turn a currency's currency_iso_code_id into
' a code string. LoadRecsIfNeedBe follows the same fetch, cache and parse sequence as the other
' entities. It returns early once loaded and records errors in globalsStuff.DataErrorText rather
' than throwing them.
Imports Newtonsoft.Json

Public Class SageLine200currencyISOCode
    Inherits Sage200CommonEntity

    ''' <summary>
    ''' Deserialization shape for one entry; Json.NET matches JSON property names to these
    ''' properties and ignores any others.
    ''' </summary>
    Public Class currency_iso_codes
        Public Property id As Long
        Public Property code As String
        Public Property name As String
        Public Property date_time_updated As Date
    End Class

    Public Sub New()
        objName = "Currency ISO Code"
        jsonEndPoint = "v1/currency_iso_codes"
        Search_CodeIsANumber = False ' This makes sure thata search will use an alphabetical search first
        Search_AllowNameSearch = True
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
    End Sub

    Public Overrides Function LoadRecsIfNeedBe() As Long
        Dim noRecs As Long = 0
        Dim tmp As String
        Dim myResponse As IEnumerable(Of currency_iso_codes)
        Dim objRec As recordClass
        Dim recIDX As Long

        ' Cleared at the start of every call, including one that returns early, so earlier error
        ' text is lost on the next call.
        globalsStuff.DataErrorText = ""

        If (listRead = True) And (dataHasChanged = False) Then Return 0

        recIDX = 0

        recListCode.Clear()
        recListID.Clear()

        Try
            tmp = ""
            ' A cached copy is parsed exactly like a fresh API response, so both sources must hold
            ' the same JSON array text.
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
                myResponse = JsonConvert.DeserializeObject(Of IEnumerable(Of currency_iso_codes))(tmp)
                For Each itm In myResponse
                    ' Entries with an empty or Nothing name are skipped entirely and not counted.
                    If itm.name <> "" Then
                        ' We only really need these particular properies.
                        objRec = New recordClass
                        objRec.id = itm.id
                        objRec.code = itm.code
                        objRec.name = itm.name

                        ' Only the ID table is filled, so code lookups on this entity find
                        ' nothing; a repeated ID keeps the first entry but is still counted in
                        ' noRecs.
                        If Not recListID.ContainsKey(objRec.id) Then recListID.Add(objRec.id, objRec)
                        noRecs += 1
                    End If
                Next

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
