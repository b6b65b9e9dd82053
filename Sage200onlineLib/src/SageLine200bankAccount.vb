' Loads the full bank account list from its endpoint, or from a local cache when the base class
' says to, and indexes it both by code and by id. The two lookup functions answer only from these
' indexes and trigger a load first. LoadRecsIfNeedBe returns early when the list was already read
' and dataHasChanged is not set. Otherwise it clears both indexes and rebuilds them. An error
' still marks the list as read, so a later call reloads only if dataHasChanged is still set.
Imports Newtonsoft.Json
Imports APIClientLibrary
Imports SageID.PublicClient
Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class SageLine200bankAccount
    Inherits Sage200CommonEntity
    Public Sub New()
        MyBase.New()
        objName = "Bank"
        jsonEndPoint = "v1/banks"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown id, and also after a failed load, because the indexes are
    ''' then empty.
    ''' </summary>
    Public Function GetRecByID(ID As Long) As jsonBankAcc
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return recListID(ID).obj
        Else
            Return Nothing
        End If
    End Function
    Public Function getRecByCode(code As String) As jsonBankAcc
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return recListCode(code).obj
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function LoadRecsIfNeedBe() As Long
        ' Cleared at the start so callers can tell whether this call failed.
        globalsStuff.DataErrorText = ""
        LoadRecsIfNeedBe = 0
        If listRead And Not dataHasChanged Then
            Exit Function
        End If
        Dim recCount As Long = 0
        ' Clearing before the fetch means a failed fetch leaves both lookups empty rather than
        ' stale.
        recListCode.Clear()
        recListID.Clear()
        Try
            Dim returnedData = ""
            ' An API response is written to the cache only when it is non-empty, so an empty reply
            ' never overwrites cached data.
            If ShouldDoAReadFromCache() Then
                returnedData = cacheRead()
            Else
                globalsStuff.checkCreateAPIClient()
                returnedData = globalsStuff.apiClient.Get(jsonEndPoint)
                If ShouldDoAWriteToCache() And returnedData <> "" Then cacheWrite(returnedData)
            End If

            If returnedData <> "" Then
                Dim dataAsJsonObj = JsonConvert.DeserializeObject(Of IEnumerable(Of jsonBankAcc))(returnedData)
                For Each jsonObja In dataAsJsonObj
                    ' Accounts without a code are left out of both indexes and are not counted.
                    If jsonObja.code <> "" Then
                        Dim x As New recordClass
                        x.id = jsonObja.id
                        x.code = jsonObja.code
                        x.name = jsonObja.description
                        x.obj = jsonObja
                        ' On a duplicate code or id, the first row wins for that index. recCount
                        ' still counts every coded row, so it can exceed the index sizes.
                        If Not recListCode.ContainsKey(x.code) Then
                            recListCode.Add(x.code, x)
                        End If
                        If Not recListID.ContainsKey(x.id) Then
                            recListID.Add(x.id, x)
                        End If
                        recCount = recCount + 1
                    End If
                Next
                ' Reset only when data arrived. An empty reply leaves the flag as it was, so a set
                ' flag makes the next call retry.
                dataHasChanged = False
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
        listRead = True
        ' Returns the number of coded rows read on this call. It is 0 when the already-loaded list
        ' is reused.
        Return recCount
    End Function


    Public Class jsonBankAcc
        Public Property id As Long
        Public Property code As String
        Public Property description As String
        Public Property sort_code As String
        Public Property account_no  As String
        Public Property bank_name  As String
        Public Property account_type  As String
        Public Property account_status_type  As String
        Public Property balance  As Double
        Public Property balance_in_base  As Double
        Public Property overdraft_limit As Double
        Public Property account_name As String
        Public Property iban As String
        Public Property bic As String

        Public Property statement_balance  As Double


        Public Property account_currency_id As Long
        Public Property date_time_updated As Date

        Public Sub New()

        End Sub
    End Class

End Class
