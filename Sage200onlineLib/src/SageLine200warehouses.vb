' Loads the warehouse list from its endpoint and indexes it in the inherited id and code
' dictionaries. The warehouse name serves as both code and display name. The load follows the same
' steps as the other lookups: skip when already read and unchanged, otherwise clear, fetch from
' the cache or the API, parse and index.
Imports Newtonsoft.Json
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class SageLine200warehouses
    Inherits Sage200CommonEntity

    Sub New()
        MyBase.New()
        objName = "Warehouses"
        jsonEndPoint = "v1/warehouses"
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
    ''' Returns the count of named warehouses parsed, or 0 on an early return or a failed load.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe() As Int64
        globalsStuff.DataErrorText = ""
        Dim TotalRecsRead As Int64 = 0
        If listRead And Not dataHasChanged Then Return 0
        Dim jsonData As String
        Dim nextpage As Int64

        nextpage = 0
        recListCode.Clear()
        recListID.Clear()

        Try
            jsonData = ""
            ' The cache and the API both yield the raw JSON array text. An empty result skips
            ' parsing and leaves dataHasChanged as it was.
            If ShouldDoAReadFromCache() Then
                jsonData = cacheRead()
            Else
                globalsStuff.checkCreateAPIClient()
                jsonData = globalsStuff.apiClient.Get(jsonEndPoint)
                If ShouldDoAWriteToCache() And jsonData <> "" Then cacheWrite(jsonData)
            End If

            If jsonData <> "" Then
                Dim tempList As IEnumerable(Of warehouses) = JsonConvert.DeserializeObject(Of IEnumerable(Of warehouses))(jsonData)
                For Each rec As warehouses In tempList
                    If rec.name <> "" Then
                        Dim newRec As New recordClass
                        newRec.id = rec.id
                        ' Warehouses have no separate code field, so the name is the code key. Of
                        ' two warehouses with the same name, only the first is stored under that
                        ' key, though both go into the id list if their ids differ.
                        newRec.code = rec.name
                        newRec.name = rec.name
                        newRec.obj = rec

                        ' only add the record if the reference doesn't already exist
                        If Not recListCode.ContainsKey(newRec.code) Then
                            recListCode.Add(newRec.code, newRec)
                        End If
                        If Not recListID.ContainsKey(newRec.id) Then
                            recListID.Add(newRec.id, newRec)
                        End If
                        TotalRecsRead = TotalRecsRead + 1
                    End If
                Next rec

                dataHasChanged = False
            End If

        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientLibrary.APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try

        ' Marked read even when a caught error left the lists empty.
        listRead = True
        Return TotalRecsRead
    End Function

    ''' <summary>
    ''' Only these three fields are bound from the JSON; other fields in the response are ignored
    ''' under the default Newtonsoft settings.
    ''' </summary>
    Public Class warehouses
        Public Property id As Int64
        Public Property name As String
        Public Property date_time_updated As Date
    End Class

End Class
