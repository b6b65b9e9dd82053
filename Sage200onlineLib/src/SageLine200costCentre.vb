' Loads the cost centre list from the v1/cost_centres endpoint, or from a cached copy, into the
' base class's code and ID lookup tables. The constructor sets the endpoint and search settings
' that the inherited members use. LoadRecsIfNeedBe fetches the JSON text once, turns it into
' jsonCostCentre items and builds one recordClass per item. Later calls return early until
' dataHasChanged is set again, so the lookups are rebuilt only on demand.
Imports Newtonsoft.Json

Public Class SageLine200costCentre
    Inherits Sage200CommonEntity

    Public Sub New()
        objName = "Cost Centre"
        jsonEndPoint = "v1/cost_centres"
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
        Dim itm As jsonCostCentre
        Dim tmp As String
        Dim myResponse As IEnumerable(Of jsonCostCentre)
        Dim objRec As recordClass
        Dim recIDX As Long

        globalsStuff.DataErrorText = ""

        ' Returns 0 when the list is already loaded and unchanged, so a zero result means no
        ' reload happened, not that the list is empty.
        If (listRead = True) And (dataHasChanged = False) Then Return 0

        recIDX = 0

        ' Both tables are emptied before the try block, so if the fetch or parsing fails the
        ' lookups stay empty rather than holding stale records.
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
                myResponse = JsonConvert.DeserializeObject(Of IEnumerable(Of jsonCostCentre))(tmp)
                For Each itm In myResponse
                    ' We only really need these particular properies.
                    objRec = New recordClass
                    ' Only id, code and name are copied; obj is not assigned here, unlike in the
                    ' currency loader.
                    objRec.id = itm.id
                    objRec.code = itm.code
                    objRec.name = itm.name

                    ' On a duplicate code or ID the first record is kept, while noRecs still
                    ' counts every item: three items with two sharing a code give noRecs 3 and two
                    ' code entries.
                    If Not recListCode.ContainsKey(objRec.code) Then recListCode.Add(objRec.code, objRec)
                    If Not recListID.ContainsKey(objRec.id) Then recListID.Add(objRec.id, objRec)
                    noRecs += 1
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
        ' Set even when an exception was caught, so later calls skip loading until dataHasChanged
        ' becomes True.
        listRead = True

        Return noRecs
    End Function

    Public Class jsonCostCentre
        Public id As Long
        Public code As String
        Public name As String
    End Class

End Class
