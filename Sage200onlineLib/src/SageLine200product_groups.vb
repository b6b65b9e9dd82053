' Loads all product groups from the v1/product_groups endpoint, or from the base class cache, into
' the inherited code and id dictionaries, then answers lookups from them. Both lookup functions
' call LoadRecsIfNeedBe first, so the first lookup triggers the fetch and later ones reuse the
' dictionaries while listRead is set and dataHasChanged is False.
Imports APIClientLibrary
Imports Newtonsoft.Json

Public Class SageLine200product_groups
    Inherits Sage200CommonEntity
    Public Class product_groups
        Public Property id As Long
        Public Property code As String
        Public Property description As String
        Public Property product_type As String
        Public Property can_levels_go_negative As Boolean
        Public Property date_time_updated As DateTime
    End Class
    ''' <summary>
    ''' Returns the stored product_groups object, or Nothing when the id is absent, which includes
    ''' every id after a load that produced no records.
    ''' </summary>
    Public Function GetRecByID(ID As Long) As product_groups
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return recListID.Item(ID).obj
        End If
        Return Nothing
    End Function

    Public Function getRecByCode(code As String) As product_groups
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return recListCode.Item(code).obj
        End If
        Return Nothing
    End Function

    Sub New()
        MyBase.objName = "Product Groups"
        MyBase.jsonEndPoint = "v1/product_groups"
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
    ''' Returns how many records with a description were taken on this call, and 0 when the already
    ''' read list is reused.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe() As Long
        DataErrorText = ""
        LoadRecsIfNeedBe = 0
        If listRead And Not dataHasChanged Then
            'already read
        Else
            Dim rowNum As Long = 0
            ' Both dictionaries are emptied before reading, so a failed read leaves them empty
            ' rather than stale.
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
                    Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of product_groups))(ret)
                    For Each rec In recs
                        ' VB string comparison treats Nothing as empty, so groups with a missing
                        ' or empty description are dropped and neither lookup finds them.
                        If rec.description <> "" Then
                            Dim r = New recordClass
                            r.id = rec.id
                            r.code = rec.code
                            r.name = rec.description
                            r.obj = rec
                            ' For a duplicate code or id the first record wins, yet the count
                            ' still rises: two records with id 5 give one entry and a count of 2.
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
            ' Set even after a failed read, so later calls skip loading unless dataHasChanged is
            ' still True.
            listRead = True
        End If
    End Function


End Class
