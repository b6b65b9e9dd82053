' Groups two cached lookup lists, payment methods and additional charges, each fetched as one JSON
' array from its own API endpoint. Both nested lookups follow the same path. A GetRecByID or
' getRecByCode call first runs LoadRecsIfNeedBe, which fills the inherited recListID and
' recListCode dictionaries from the cache or the API. The lookup is then answered from those
' dictionaries. The listRead and dataHasChanged flags decide whether a call reloads, so a list is
' fetched once and reused until dataHasChanged is set again.
Imports Newtonsoft.Json
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Holds one instance of each lookup, so callers working through this object share a single loaded
''' list per endpoint.
''' </summary>
Public Class SageLine200transactionLookup
    Public sop_payment_methods As New SageLine200sop_payment_methods
    Public sop_additional_charges As New SageLine200sop_additional_charges

    ''' <summary>
    ''' Resets both lookups together; each one delegates to the inherited reset.
    ''' </summary>
    Public Sub ResetAllCache()
        sop_payment_methods.ResetAllCache()
        sop_additional_charges.ResetAllCache()
    End Sub

    Public Class SageLine200sop_payment_methods
        Inherits Sage200CommonEntity

        ''' <summary>
        ''' Sets the display name and the endpoint path that LoadRecsIfNeedBe passes to
        ''' apiClient.Get.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            objName = "Payment Methods"
            jsonEndPoint = "v1/sop_payment_methods"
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
        ''' Loads on demand, then returns the deserialized record stored for this id. Returns
        ''' Nothing when no record with that id was loaded, including after a failed load.
        ''' </summary>
        Public Function GetRecByID(ID As Int64) As sop_payment_methods
            LoadRecsIfNeedBe()
            If recListID.ContainsKey(ID) Then
                Return recListID(ID).obj
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The key is the payment method's name, because LoadRecsIfNeedBe stores name as the code.
        ''' </summary>
        Public Function getRecByCode(code As String) As sop_payment_methods
            LoadRecsIfNeedBe()
            If recListCode.ContainsKey(code) Then
                Return recListCode(code).obj
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the number of records accepted in this call, or 0 when the list is already read
        ''' and unchanged. DataErrorText is cleared first, so an early return leaves no stale error
        ''' text.
        ''' </summary>
        Public Overrides Function LoadRecsIfNeedBe() As Int64
            globalsStuff.DataErrorText = ""
            Dim TotalRecsRead As Int64 = 0
            If listRead And Not dataHasChanged Then Return 0
            Dim jsonData As String
            Dim nextpage As Int64

            nextpage = 0
            ' Both dictionaries are emptied before the fetch, so if the fetch or the parse fails,
            ' lookups return Nothing rather than old data.
            recListCode.Clear()
            recListID.Clear()

            Try
                jsonData = ""
                ' Either source yields the same raw JSON text. Only a non-empty API response is
                ' written to the cache, so an empty reply is never cached.
                If ShouldDoAReadFromCache() Then
                    jsonData = cacheRead()
                Else
                    globalsStuff.checkCreateAPIClient()
                    jsonData = globalsStuff.apiClient.Get(jsonEndPoint)
                    If ShouldDoAWriteToCache() And jsonData <> "" Then cacheWrite(jsonData)
                End If

                If jsonData <> "" Then
                    ' The text must be a JSON array of payment method objects. Anything else
                    ' throws and is caught below, leaving both lists empty.
                    Dim tempList As IEnumerable(Of sop_payment_methods) = JsonConvert.DeserializeObject(Of IEnumerable(Of sop_payment_methods))(jsonData)
                    For Each rec As sop_payment_methods In tempList
                        ' VB compares Nothing as an empty string here, so records with a missing
                        ' or empty name are skipped.
                        If rec.name <> "" Then
                            Dim newRec As New recordClass
                            newRec.id = rec.id
                            ' The name becomes the lookup code and the description becomes the
                            ' display name, unlike additional charges, which carry their own code
                            ' field.
                            newRec.code = rec.name
                            newRec.name = rec.description
                            newRec.obj = rec

                            ' only add the record if the reference doesn't already exist
                            If Not recListCode.ContainsKey(newRec.code) Then
                                recListCode.Add(newRec.code, newRec)
                            End If
                            If Not recListID.ContainsKey(newRec.id) Then
                                recListID.Add(newRec.id, newRec)
                            End If
                            ' Counts every accepted record, duplicates included. Two records both
                            ' named X give a count of 2, but only the first is reachable by code.
                            TotalRecsRead = TotalRecsRead + 1
                        End If
                    Next rec

                    ' Cleared only after a successful parse. On failure, dataHasChanged keeps its
                    ' previous value, which decides whether the next call retries.
                    dataHasChanged = False
                End If

            Catch ex As AggregateException
                ' The first matching Catch runs, so the AggregateException and APIClientException
                ' handlers must stay ahead of the general Exception handler.
                globalsStuff.HandleAggregateException(ex)
            Catch ex As APIClientLibrary.APIClientException
                globalsStuff.HandleAPIClientException(ex)
            Catch ex As Exception
                globalsStuff.DataErrorText = ex.Message
            End Try

            ' Set even after a caught error, so a later call reloads only while dataHasChanged is
            ' still true.
            listRead = True
            Return TotalRecsRead
        End Function

        ''' <summary>
        ''' Property names match the JSON field names that Newtonsoft binds to. This class is also
        ''' the type returned by GetRecByID and getRecByCode.
        ''' </summary>
        Public Class sop_payment_methods
            Public Property id As Int64
            Public Property name As String
            Public Property description As String
            Public Property bank_account_id As Int64
            Public Property currency_id As Int64
            Public Property card_processing_method As Boolean
            Public Property date_time_updated As Date
        End Class
    End Class

    ''' <summary>
    ''' Same load-then-lookup flow as payment methods, against the additional charges endpoint.
    ''' </summary>
    Public Class SageLine200sop_additional_charges
        Inherits Sage200CommonEntity

        Public Sub New()
            MyBase.New()
            objName = "Additional Charges"
            jsonEndPoint = "v1/sop_additional_charges"
            Search_CodeIsANumber = False
            Search_AllowNameSearch = True
            Search_Col1_width = 100
            Search_Col2_width = 1000
            Search_Col3_width = 0
        End Sub

        Public Overrides Sub ResetAllCache()
            MyBase.ResetAllCache()
        End Sub

        Public Function GetRecByID(ID As Int64) As sop_additional_charges
            LoadRecsIfNeedBe()
            If recListID.ContainsKey(ID) Then
                Return recListID(ID).obj
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Matches the charge's own code field, as stored by LoadRecsIfNeedBe.
        ''' </summary>
        Public Function getRecByCode(code As String) As sop_additional_charges
            LoadRecsIfNeedBe()
            If recListCode.ContainsKey(code) Then
                Return recListCode(code).obj
            Else
                Return Nothing
            End If
        End Function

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
                    Dim tempList As IEnumerable(Of sop_additional_charges) = JsonConvert.DeserializeObject(Of IEnumerable(Of sop_additional_charges))(jsonData)
                    For Each rec As sop_additional_charges In tempList
                        ' The filter checks name, not the code field that becomes the dictionary
                        ' key.
                        If rec.name <> "" Then
                            Dim newRec As New recordClass
                            newRec.id = rec.id
                            newRec.code = rec.code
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

        Public Class sop_additional_charges
            Public Property id As Int64
            Public Property code As String
            Public Property name As String
            Public Property charge_value As Double
            Public Property notional_cost_value As Double
            Public Property nominal_code_id As Int64
            Public Property tax_code_id As Int64
            Public Property date_time_updated As Date
        End Class
    End Class
End Class
