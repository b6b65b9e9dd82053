' Loads all product transaction types from v1/product_transaction_types, or from the base class
' cache, into the inherited code and id dictionaries. The load runs only when the list is unread
' or dataHasChanged is set, clears both dictionaries first, and records errors in DataErrorText
' instead of throwing.
Imports APIClientLibrary
Imports Newtonsoft.Json

Public Class SageLine200product_transaction_types
    Inherits Sage200CommonEntity
    Public Class product_transaction_types
        Public Property id As Long
        Public Property value As String
        Public Property description As String
    End Class
    Sub New()
        MyBase.objName = "Product Transaction Types"
        MyBase.jsonEndPoint = "v1/product_transaction_types"
        MyBase.Search_CodeIsANumber = False
        MyBase.Search_AllowNameSearch = True
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
    End Sub
    ''' <summary>
    ''' Returns the number of records with a description taken on this call, counting duplicates, or
    ''' 0 when the list is reused.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe() As Long
        DataErrorText = ""
        LoadRecsIfNeedBe = 0
        If listRead And Not dataHasChanged Then
            'already read
        Else
            Dim rowNum As Long = 0
            recListCode.Clear()
            recListID.Clear()
            Try
                Dim ret As String = ""
                If ShouldDoAReadFromCache() Then
                    ret = cacheRead()
                Else
                    checkCreateAPIClient()
                    ret = apiClient.Get(jsonEndPoint)
                    If ShouldDoAWriteToCache() And ret <> "" Then
                        cacheWrite(ret)
                    End If
                End If

                If ret <> "" Then
                    Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of product_transaction_types))(ret)
                    For Each rec In recs
                        ' Types whose description is Nothing or empty are skipped, so they never
                        ' reach either dictionary.
                        If rec.description <> "" Then
                            Dim r = New recordClass
                            r.id = rec.id
                            ' These records have no code of their own, so the code key is the id
                            ' as text: id 7 is stored under "7" as well as under 7.
                            r.code = CStr(rec.id)
                            r.name = rec.description
                            r.obj = rec
                            If Not recListCode.ContainsKey(r.code) Then recListCode.Add(r.code, r)
                            If Not recListID.ContainsKey(r.id) Then recListID.Add(r.id, r)
                            LoadRecsIfNeedBe += 1
                        End If
                    Next
                    dataHasChanged = False
                End If
            Catch ex As AggregateException
                HandleAggregateException(ex)
            Catch ex As APIClientException
                HandleAPIClientException(ex)
            Catch ex As Exception
                DataErrorText = ex.Message
            End Try
            ' Set even on failure; a load that returned nothing retries later only while
            ' dataHasChanged stays True.
            listRead = True
        End If
    End Function

End Class
