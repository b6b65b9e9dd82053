' Loads the tax code list from the tax codes endpoint into the inherited id and code dictionaries
' and answers lookups from them. GetRecByID and getRecByCode each call LoadRecsIfNeedBe first.
' That call returns at once when the list is already read and unchanged; otherwise it refetches
' from the cache or the API and rebuilds both dictionaries.
Imports Newtonsoft.Json
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class SageLine200vat
    Inherits Sage200CommonEntity

    Sub New()
        MyBase.New()
        objName = "Tax Code"
        jsonEndPoint = "v1/tax_codes"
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
    ''' Returns how many named records were accepted. A caught error leaves both dictionaries empty,
    ''' records the failure through globalsStuff, and still marks the list read.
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
            If ShouldDoAReadFromCache() Then
                jsonData = cacheRead()
            Else
                globalsStuff.checkCreateAPIClient()
                jsonData = globalsStuff.apiClient.Get(jsonEndPoint)
                If ShouldDoAWriteToCache() And jsonData <> "" Then cacheWrite(jsonData)
            End If

            If jsonData <> "" Then
                Dim tempList As IEnumerable(Of tax_codes) = JsonConvert.DeserializeObject(Of IEnumerable(Of tax_codes))(jsonData)
                For Each rec As tax_codes In tempList
                    If rec.name <> "" Then
                        Dim newRec As New recordClass
                        newRec.id = rec.id
                        ' The numeric code is keyed by its text form, so code 5 is stored under
                        ' "5".
                        newRec.code = rec.code.ToString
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

        listRead = True
        Return TotalRecsRead
    End Function

    Public Function GetRecByID(ID As Int64) As tax_codes
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return recListID(ID).obj
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The code must be the decimal text of the numeric tax code, matching the key built in
    ''' LoadRecsIfNeedBe.
    ''' </summary>
    Public Function getRecByCode(code As String) As tax_codes
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return recListCode(code).obj
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' This is the deserialization target. Because code is numeric here, a non-numeric code in the
    ''' JSON makes the whole parse fail.
    ''' </summary>
    Public Class tax_codes
        Public Property id As Int64
        Public Property code As Int64
        Public Property name As String
        Public Property tax_rate As Double
        Public Property terms As String
        Public Property terms_description As String
        Public Property date_time_updated As Date
    End Class

End Class
