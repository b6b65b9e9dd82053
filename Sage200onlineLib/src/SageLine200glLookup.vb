' Keeps department and nominal report category lists from the Sage 200 API in two in-memory
' dictionaries, one keyed by code and one by id, with a save path for departments. It also groups
' these lookup entities so their caches can be reset together. Each LoadRecsIfNeedBe reloads only
' when the list has not been read yet or dataHasChanged is True. A reload gets JSON from the cache
' or from apiClient.Get, deserializes it and fills both dictionaries. Errors are caught and stored
' in the global DataErrorText instead of being thrown, so callers should check that text after a
' call.
Imports APIClientLibrary
Public Class SageLine200department
    Inherits Sage200CommonEntity
    ''' <summary>
    ''' Newtonsoft fills these fields from the endpoint's JSON, and save serializes them back as the
    ''' request body.
    ''' </summary>
    Public Class jsonDepartment
        Public id As Long
        Public code As String
        Public name As String
    End Class

    Sub New()
        objName = "Department"
        jsonEndPoint = "v1/departments"

        MyBase.Search_CodeIsANumber = False
        MyBase.Search_AllowNameSearch = True
        MyBase.Search_Col1_width = 100
        MyBase.Search_Col2_width = 1000
        MyBase.Search_Col3_width = 0

    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
    End Sub


    Public Overrides Function LoadRecsIfNeedBe() As Long
        DataErrorText = ""
        LoadRecsIfNeedBe = 0


        ' Skipping the reload returns 0, not the number of records held. A second call with
        ' nothing changed returns 0 even when the lists are full.
        If listRead And dataHasChanged = False Then Exit Function
        Dim RecCount As Long = 0
        Dim newRec As recordClass

        ' Both lists are cleared before the Try, so a failed load leaves them empty. Because
        ' listRead is still set at the end, later calls do not retry until dataHasChanged becomes
        ' True.
        recListCode.Clear()
        recListID.Clear()

        Try

            Dim ret As String = ""

            If ShouldDoAReadFromCache() Then
                ret = cacheRead()
            Else

                checkCreateAPIClient()

                ret = apiClient.Get(jsonEndPoint)
                ' Only a non-empty response is written, so an empty reply never reaches the cache.
                If ShouldDoAWriteToCache() And ret <> "" Then
                    cacheWrite(ret)
                End If
            End If

            If ret <> "" Then



                ' An empty response skips this block, which leaves the lists empty and
                ' dataHasChanged unchanged.
                Dim js = Newtonsoft.Json.JsonConvert.DeserializeObject(Of IEnumerable(Of jsonDepartment))(ret)


                For Each department As jsonDepartment In js
                    newRec = New recordClass
                    newRec.id = department.id
                    newRec.code = department.code
                    newRec.name = department.name
                    ' When codes or ids repeat, the first record wins, but RecCount counts every
                    ' record. Three departments that share one code give RecCount 3 but only one
                    ' entry in recListCode.
                    If recListCode.ContainsKey(newRec.code) = False Then recListCode.Add(newRec.code, newRec)
                    If recListID.ContainsKey(newRec.id) = False Then recListID.Add(newRec.id, newRec)
                    RecCount += 1
                Next
                ' This flag is cleared only after a full parse, so an exception keeps any pending
                ' reload request.
                dataHasChanged = False
            End If


        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientException
            HandleAPIClientException(ex)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try
        ' This is set even after an exception, which marks the list as read whether or not loading
        ' worked.
        listRead = True

        Return RecCount
    End Function

    Public Function save(rec As jsonDepartment) As Boolean
        save = False

        Dim origCode As String = ""

        Try
            ' For an existing record, code is set to Nothing before serializing, so the PUT body
            ' carries a null code. The code is put back after the Put so the dictionaries can
            ' still be keyed by it.
            If rec.id > 0 Then
                origCode = rec.code
                rec.code = Nothing
            End If

            Dim value As String = Newtonsoft.Json.JsonConvert.SerializeObject(rec)

            checkCreateAPIClient()

            Dim ret As String = ""

            If rec.id > 0 Then
                ret = apiClient.Put(jsonEndPoint & "/" & rec.id, value)
                rec.code = origCode
            Else
                ret = apiClient.Post(jsonEndPoint, value)
            End If

            ' The lists are updated from rec as sent, and ret is never parsed. A newly posted
            ' department still has id 0, so it goes into recListID under key 0 if that key is
            ' free.
            If recListCode.ContainsKey(rec.code) = True Then
                recListCode.Item(rec.code).name = rec.name
            Else
                Dim newRec As New recordClass
                newRec.id = rec.id
                newRec.code = rec.code
                newRec.name = rec.name

                If recListCode.ContainsKey(newRec.code) = False Then recListCode.Add(newRec.code, newRec)
                If recListID.ContainsKey(newRec.id) = False Then recListID.Add(newRec.id, newRec)
            End If

            ' Clearing the cache means a later cache read cannot return the list as it was before
            ' the save. The in-memory lists stay in use because listRead and dataHasChanged are
            ' not changed here.
            cacheClear()

            ' If an exception is caught, the function returns the False set at the start, and
            ' DataErrorText holds the error.
            Return True

        Catch ex As AggregateException
            HandleAggregateException(ex)
        Catch ex As APIClientException
            HandleAPIClientException(ex)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try

    End Function

End Class


''' <summary>
''' Holds one instance of each lookup entity, so a caller can reach them all and reset them
''' together.
''' </summary>
Public Class SageLine200glLookup
    Public department As New SageLine200department
    Public costCentre As New SageLine200costCentre
    Public bankAccount As New SageLine200bankAccount

    Public nominal_report_categories As New SageLine200nominal_report_categories

    ''' <summary>
    ''' Each entity drops its own cache. There is no error handling here, so an exception in one
    ''' call stops the resets that follow it.
    ''' </summary>
    Public Sub ResetAllCache()
        department.ResetAllCache()
        costCentre.ResetAllCache()
        bankAccount.ResetAllCache()
        nominal_report_categories.ResetAllCache()
    End Sub

    ''' <summary>
    ''' These names match the string values that the API returns in account_report_category_type.
    ''' </summary>
    Public Enum nominal_report_category_types
        NominalReportingCategoryTypeExpense
        NominalReportingCategoryTypeIncome
        NominalReportingCategoryTypeAsset
        NominalReportingCategoryTypeLiability
        NominalReportingCategoryTypeUndefinedPL
        NominalReportingCategoryTypeUndefinedBS
    End Enum
    Public Enum BankAccountTypeCurrent
        BankAccountTypeCurrent
        BankAccountTypeDeposit
        BankAccountTypeSagePayments
        BankAccountTypeSageCloudPayments
    End Enum
    Public Class SageLine200nominal_report_categories
        Inherits Sage200CommonEntity
        Public Class nominal_report_categories
            Public Property id As Long
            Public Property account_report_type As String
            Public Property code As String
            Public Property description As String
            Public Property account_report_category_type As String ' e.g. 'NominalReportingCategoryTypeUndefinedPL',
            Public Property date_time_updated As Date '  "2020-05-07T22:20:50.417Z",
        End Class
        ''' <summary>
        ''' Triggers a load first, then returns the full deserialized category kept in obj. It
        ''' returns Nothing when the id is absent or the load failed.
        ''' </summary>
        Public Function GetRecByID(ID As Long) As nominal_report_categories
            LoadRecsIfNeedBe()
            If recListID.ContainsKey(ID) = True Then
                Return recListID.Item(ID).obj
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Looks up by code with the same lazy load as GetRecByID.
        ''' </summary>
        Public Function getRecByCode(code As String) As nominal_report_categories
            LoadRecsIfNeedBe()

            If recListCode.ContainsKey(code) = True Then
                Return recListCode.Item(code).obj
            Else
                Return Nothing
            End If

        End Function

        Sub New()
            objName = "Report Categories"
            jsonEndPoint = "v1/nominal_report_categories"

            MyBase.Search_CodeIsANumber = False
            MyBase.Search_AllowNameSearch = True
            MyBase.Search_Col1_width = 100
            MyBase.Search_Col2_width = 1000
            MyBase.Search_Col3_width = 0

        End Sub


        Public Overrides Sub ResetAllCache()
            MyBase.ResetAllCache()
        End Sub


        Public Overrides Function LoadRecsIfNeedBe() As Long
            DataErrorText = ""
            LoadRecsIfNeedBe = 0


            If listRead And dataHasChanged = False Then Exit Function
            Dim RecCount As Long = 0
            Dim newRec As recordClass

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



                    Dim js = Newtonsoft.Json.JsonConvert.DeserializeObject(Of IEnumerable(Of nominal_report_categories))(ret)


                    For Each category As nominal_report_categories In js
                        ' VB treats a Nothing string as equal to "", so categories with a missing
                        ' or empty description are skipped. They are also left out of RecCount.
                        If category.description <> "" Then
                            newRec = New recordClass
                            newRec.id = category.id
                            newRec.code = category.code
                            newRec.name = category.description
                            ' Unlike departments, each record keeps the whole category object, so
                            ' the Get functions can return every property.
                            newRec.obj = category
                            If recListCode.ContainsKey(newRec.code) = False Then recListCode.Add(newRec.code, newRec)
                            If recListID.ContainsKey(newRec.id) = False Then recListID.Add(newRec.id, newRec)
                            RecCount += 1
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
            listRead = True

            Return RecCount
        End Function

    End Class


End Class
