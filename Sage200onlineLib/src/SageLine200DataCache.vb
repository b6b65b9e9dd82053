' Caches Sage 200 customer contacts, customer delivery addresses and salutations. Each is fetched
' as JSON through the shared client in globalsStuff, deserialized with Json.NET into a nested
' class, and indexed in the base class's recListID and recListCode dictionaries. LoadRecsIfNeedBe
' refetches only when the list is unread or dataHasChanged is set, and every typed getter calls it
' first, so lookups load data on demand. Contacts and addresses are limited to the customer set by
' AccountChanged, while salutations are loaded in full and may come from a local cache. Failures
' are caught and passed to globalsStuff handlers or stored in DataErrorText.
Option Strict Off
Imports APIClientLibrary
Imports Newtonsoft.Json

Public Class SageLine200customer_contacts
    Inherits Sage200CommonEntity

    ''' <summary>
    ''' Customer ID placed in the $filter query. It is 0 until AccountChanged runs, and
    ''' ResetAllCache puts it back to 0, so loading after a plain reset filters on customer_id eq 0.
    ''' </summary>
    Dim currentAccountID As Int64 = 0


    ''' <summary>
    ''' Configures the base entity: display name, relative endpoint and search settings, with column
    ''' widths 100, 1000 and 0.
    ''' </summary>
    Public Sub New()
        MyBase.objName = "Contact"
        MyBase.jsonEndPoint = "v1/customer_contacts"
        MyBase.Search_CodeIsANumber = False
        MyBase.Search_AllowNameSearch = True
        MyBase.Search_Col1_width = 100
        MyBase.Search_Col2_width = 1000
        MyBase.Search_Col3_width = 0
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        currentAccountID = 0
    End Sub

    ''' <summary>
    ''' The order matters here. ResetAllCache zeroes currentAccountID, so the new id must be stored
    ''' after the reset, not before it.
    ''' </summary>
    Public Sub AccountChanged(id As Int64)
        ResetAllCache()
        currentAccountID = id
    End Sub

    ''' <summary>
    ''' Json.NET fills these properties from the JSON fields with the same names.
    ''' </summary>
    Public Class customer_contacts
        Public Property id As Int64
        Public Property customer_id As Int64
        Public Property salutation_id As Int64
        Public Property name As String
        Public Property first_name As String
        Public Property middle_name As String
        Public Property last_name As String
        Public Property is_default As Boolean
        Public Property default_telephone As String
        Public Property default_email As String
        Public Property date_time_updated As DateTime
    End Class

    ''' <summary>
    ''' Given a record ID, returns the appropriately typed record (or nothing if not found)
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    Public Function GetRecByID(ID As Int64) As customer_contacts
        ' Loads first, so the first lookup may trigger a network call. If that load fails, the
        ' dictionaries stay empty and Nothing is returned.
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return CType(recListID(ID).obj, SageLine200customer_contacts.customer_contacts)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Given a record's (string) code, returns the appropriately typed record (or nothing if not found)
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    Public Function getRecByCode(code As String) As customer_contacts
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return CType(recListCode(code).obj, SageLine200customer_contacts.customer_contacts)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function LoadRecsIfNeedBe() As Int64


        ' The error text is cleared even when the cached list is reused, so it only reflects the
        ' latest call.
        globalsStuff.DataErrorText = ""
        Dim recnum As Int64 = 0
        ' Returns 0 when no reload is needed, so the result counts records added by this call, not
        ' the size of the cache.
        If (listRead And Not dataHasChanged) Then
            Return recnum
        End If
        Dim jsonResult As String
        Dim linenum As Int64 = 0
        ' Both dictionaries are emptied before the fetch, so a failed request leaves no records
        ' behind.
        recListCode.Clear()
        recListID.Clear()

        Try
            jsonResult = ""
            globalsStuff.checkCreateAPIClient()

            ' For account 42 this requests "v1/customer_contacts?$filter=customer_id eq 42".
            jsonResult = globalsStuff.apiClient.Get(jsonEndPoint & "?$filter=customer_id eq " & currentAccountID)
            If jsonResult <> "" Then
                Dim contacts As IEnumerable(Of customer_contacts)
                ' The response must be a JSON array. Anything else throws and ends up in
                ' DataErrorText through the general catch.
                contacts = JsonConvert.DeserializeObject(Of IEnumerable(Of customer_contacts))(jsonResult)
                For Each contact As customer_contacts In contacts
                    Dim newRec As New recordClass
                    newRec.id = contact.id
                    ' The numeric id doubles as the code (implicit conversion under Option Strict
                    ' Off), so contact 17 is found by code "17".
                    newRec.code = contact.id
                    ' VB treats a Nothing string as empty in concatenation. A contact with only
                    ' last_name "Smith" therefore gets the name " Smith".
                    newRec.name = contact.first_name & " " & contact.last_name
                    newRec.obj = contact
                    ' For duplicate ids the first record wins in each dictionary, but recnum still
                    ' counts every item.
                    If Not recListCode.ContainsKey(newRec.code) Then recListCode.Add(newRec.code, newRec)
                    If (Not recListID.ContainsKey(newRec.id)) Then recListID.Add(newRec.id, newRec)
                    recnum += 1
                Next
                ' Because dataHasChanged is cleared only after a successful parse, a load
                ' triggered by it is retried on the next call if this one fails.
                dataHasChanged = False '    had a successful online load so we can say have updated
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
        ' Set even after an error, so a load triggered only by an unread list is not retried until
        ' the cache is reset or flagged as changed.
        listRead = True
        Return recnum
    End Function

End Class

Public Class SageLine200customer_delivery_addresses
    Inherits Sage200CommonEntity

    Dim currentAccountID As Int64 = 0
    ''' <summary>
    ''' Id of the default delivery address found during a load. It is reset to 0 only by
    ''' ResetAllCache.
    ''' </summary>
    Dim defaultID As Int64 = 0

    Public Sub New()
        MyBase.objName = "Delivery Addresses"
        MyBase.jsonEndPoint = "v1/customer_delivery_addresses"
        MyBase.Search_CodeIsANumber = False
        MyBase.Search_AllowNameSearch = True
        MyBase.Search_Col1_width = 100
        MyBase.Search_Col2_width = 1000
        MyBase.Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Clears the base cache plus this class's account filter and default address.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        currentAccountID = 0
        defaultID = 0
    End Sub

    ''' <summary>
    ''' Same ordering rule as for contacts: reset first, then store the account, because the reset
    ''' zeroes it.
    ''' </summary>
    Public Sub AccountChanged(id As Int64)
        ResetAllCache()
        currentAccountID = id
    End Sub

    Public Class customer_delivery_addresses
        Public Property contact As String
        Public Property country As String
        Public Property customer_id As Int64
        Public Property description As String
        Public Property email As String
        Public Property fax As String
        Public Property is_default As Boolean
        Public Property postal_name As String
        Public Property tax_code_id As Int64
        Public Property tax_number As String
        Public Property telephone As String
        Public Property id As Int64
        Public Property address_1 As String
        Public Property address_2 As String
        Public Property address_3 As String
        Public Property address_4 As String
        Public Property city As String
        Public Property county As String
        Public Property postcode As String
        Public Property address_country_code_id As Int64
        Public Property date_time_updated As DateTime
    End Class

    ''' <summary>
    ''' Given a record ID, returns the appropriately typed record (or nothing if not found)
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    Public Function GetRecByID(ID As Int64) As customer_delivery_addresses
        ' Loads on demand before the lookup, as for contacts.
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return CType(recListID(ID).obj, SageLine200customer_delivery_addresses.customer_delivery_addresses)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Given a record's (string) code, returns the appropriately typed record (or nothing if not found)
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    Public Function getRecByCode(code As String) As customer_delivery_addresses
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return CType(recListCode(code).obj, SageLine200customer_delivery_addresses.customer_delivery_addresses)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function LoadRecsIfNeedBe() As Int64


        globalsStuff.DataErrorText = ""
        Dim recnum As Int64 = 0
        If (listRead And Not dataHasChanged) Then
            Return recnum
        End If
        Dim jsonResult As String
        Dim linenum As Int64 = 0
        recListCode.Clear()
        recListID.Clear()


        Try
            jsonResult = ""
            globalsStuff.checkCreateAPIClient()

            ' Uses the same customer filter as contacts, so it depends on AccountChanged having
            ' been called.
            jsonResult = globalsStuff.apiClient.Get(jsonEndPoint & "?$filter=customer_id eq " & currentAccountID)
            If jsonResult <> "" Then
                Dim addresses As IEnumerable(Of customer_delivery_addresses)
                addresses = JsonConvert.DeserializeObject(Of IEnumerable(Of customer_delivery_addresses))(jsonResult)
                For Each address As customer_delivery_addresses In addresses
                    ' Addresses with an empty or missing description are skipped entirely. They
                    ' are not indexed, not counted and never become the default.
                    If address.description <> "" Then
                        Dim newRec As New recordClass
                        newRec.id = address.id
                        ' As with contacts, the code is the id, so lookups by code use the id's
                        ' text.
                        newRec.code = address.id
                        newRec.name = address.description
                        newRec.obj = address
                        ' If several kept addresses are flagged default, the last one in the
                        ' response wins.
                        If address.is_default Then defaultID = address.id
                        ' For duplicate ids only the first address is indexed, though each one is
                        ' counted.
                        If Not recListCode.ContainsKey(newRec.code) Then recListCode.Add(newRec.code, newRec)
                        If (Not recListID.ContainsKey(newRec.id)) Then recListID.Add(newRec.id, newRec)
                        recnum += 1
                    End If
                Next
                dataHasChanged = False '    had a successful online load so we can say have updated
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
        listRead = True
        Return recnum
    End Function


End Class

''' <summary>
''' Salutations are not per-customer. The whole list is fetched, and the local cache can be used in
''' place of a network call.
''' </summary>
Public Class SageLine200salutations
    Inherits Sage200CommonEntity


    Public Sub New()
        MyBase.objName = "Salutations"
        MyBase.jsonEndPoint = "v1/salutations"
        MyBase.Search_CodeIsANumber = False
        MyBase.Search_AllowNameSearch = True
        MyBase.Search_Col1_width = 100
        MyBase.Search_Col2_width = 1000
        MyBase.Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Only delegates to the base class because there is no extra state to clear.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
    End Sub

    Public Class salutations
        Public Property id As Int64
        Public Property is_default As Boolean
        Public Property code As String
        Public Property description As String
        Public Property date_time_updated As DateTime
    End Class

    ''' <summary>
    ''' The return value and reload rules are the same as the customer loaders.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe() As Int64


        globalsStuff.DataErrorText = ""
        Dim recnum As Int64 = 0
        If (listRead And Not dataHasChanged) Then
            Return recnum
        End If
        Dim jsonResult As String
        Dim linenum As Int64 = 0
        recListCode.Clear()
        recListID.Clear()

        Try
            jsonResult = ""
            ' The base class decides whether a locally cached JSON copy is used instead of calling
            ' the API.
            If ShouldDoAReadFromCache() Then
                jsonResult = cacheRead()
            Else
                globalsStuff.checkCreateAPIClient()
                jsonResult = globalsStuff.apiClient.Get(jsonEndPoint)
                ' Only a non-empty online response is written to the cache, so an empty reply
                ' never overwrites an earlier saved copy.
                If (ShouldDoAWriteToCache() And jsonResult <> "") Then cacheWrite(jsonResult)
            End If

            ' Cached and online JSON go through the same parse, so dataHasChanged is also cleared
            ' after a cache read.
            If jsonResult <> "" Then
                Dim salutationList As IEnumerable(Of salutations)
                salutationList = JsonConvert.DeserializeObject(Of IEnumerable(Of salutations))(jsonResult)
                For Each salutation As salutations In salutationList
                    ' Salutations without a description are left out of both dictionaries and the
                    ' count.
                    If salutation.description <> "" Then
                        Dim newRec As New recordClass
                        newRec.id = salutation.id
                        ' A salutation's own code property is ignored. Its id is used as the
                        ' lookup code.
                        newRec.code = salutation.id
                        newRec.name = salutation.description
                        newRec.obj = salutation
                        If Not recListCode.ContainsKey(newRec.code) Then recListCode.Add(newRec.code, newRec)
                        If (Not recListID.ContainsKey(newRec.id)) Then recListID.Add(newRec.id, newRec)
                        recnum += 1
                    End If
                Next
                dataHasChanged = False '    had a successful online load so we can say have updated
            End If
        Catch ex As AggregateException
            globalsStuff.HandleAggregateException(ex)
        Catch ex As APIClientException
            globalsStuff.HandleAPIClientException(ex)
        Catch ex As Exception
            globalsStuff.DataErrorText = ex.Message
        End Try
        listRead = True
        Return recnum
    End Function

End Class

''' <summary>
''' Holds a shared salutations cache. Its ResetAllCache resets only that cache.
''' </summary>
Public Class SageLine200customerLookup
    Public salutations As SageLine200salutations
    Public Sub New()
        salutations = New SageLine200salutations()
    End Sub

    Public Sub ResetAllCache()
        salutations.ResetAllCache()
    End Sub

End Class
