' Connects to Sage 200 companies through the API client and keeps every company opened in the
' session, with curDB pointing at the current one. Each company is keyed by a short code generated
' from its name. The company list comes from the sites endpoint. ChangeOrOpenCompany uses the
' generated code either to reuse an already opened company or to create one, then switches the
' site and company IDs and rebuilds the API client. Other methods start and poll background loads
' of nominal data, reset the current company's caches, and close everything.
Imports System.Windows.Forms
Imports APIClientLibrary
Imports Newtonsoft.Json


''' <summary>
''' One entry from the v1/sites response; OLEcode is filled in after deserialization by GetOLEcode.
''' </summary>
Public Class sage200Company
    Public company_id As Long
    Public company_name As String
    Public site_id As String
    Public site_name As String
    Public site_short_name As String
    Public OLEcode As String = ""
End Class
Public Class sage200online
    Dim APIClientFactory As New APIClientFactoryClasss
    Dim sage200companyList As IEnumerable(Of sage200Company)
    ''' <summary>
    ''' Companies opened in this session, keyed by upper-case generated code; entries stay until
    ''' CloseDatabaseALL.
    ''' </summary>
    Dim sage200Companies As New Dictionary(Of String, sage200CompaniesClass)
    Public curDB As sage200CompaniesClass

    Sub setLogJsonFileName(logJsonFileName_ As String)

        logJsonFileName = logJsonFileName_

    End Sub
    ''' <summary>
    ''' Copies the arguments into library-level fields declared outside this class.
    ''' </summary>
    Sub initialise(ApplicationName_ As String, cacheFolder_ As String, cacheInxMins_ As Long, useSageextraElseStd_ As Boolean)
        ApplicationName = ApplicationName_
        useSageExtraElseStd = useSageextraElseStd_
        cacheFolder = cacheFolder_
        cacheInxMins = cacheInxMins_
    End Sub
    ''' <summary>
    ''' Starts background reads of nominals, departments, cost centres and bank accounts through
    ''' curDB, so a company must already be current.
    ''' </summary>
    Sub getAsyncData()
        curDB.gl.asyncReadAll()
        curDB.gl.lookup.department.asyncReadAll()
        curDB.gl.lookup.costCentre.asyncReadAll()
        curDB.gl.lookup.bankAccount.asyncReadAll()
    End Sub
    Function getAsyncStatus(ByRef txt As String) As Boolean

        Dim s As String = ""
        s = "Nominals:" & curDB.gl.getAsyncStatusTxt & vbCrLf
        s &= "Department:" & curDB.gl.lookup.department.getAsyncStatusTxt & vbCrLf
        s &= "CostCentre:" & curDB.gl.lookup.costCentre.getAsyncStatusTxt & vbCrLf
        s &= "BankAccount:" & curDB.gl.lookup.bankAccount.getAsyncStatusTxt & vbCrLf
        txt = s


        Dim ret As Boolean = False
        ' True only once all four background reads report done; txt gets one status line per read
        ' either way.
        If curDB.gl.getAsyncStatusDone And curDB.gl.lookup.department.getAsyncStatusDone And curDB.gl.lookup.costCentre.getAsyncStatusDone And curDB.gl.lookup.bankAccount.getAsyncStatusDone Then ret = True

        Return ret
    End Function
    ''' <summary>
    ''' With allRecs the whole collection at v1/url is returned; otherwise the OData $top=1 option
    ''' limits it to one record. Any exception yields Nothing.
    ''' </summary>
    Function getFirstRecord(url As String, allRecs As Boolean) As String
        'returns 1st result of a URL ... ".../url/id?query=fred" 

        Try
            checkCreateAPIClient()
            If allRecs Then
                Return apiClient.Get("v1/" & url)
            Else
                'NB: code for a "get" collection of records
                Return apiClient.Get("v1/" & url & "?$top=1")
            End If


        Catch ex2 As AggregateException
            HandleAggregateException(ex2)
        Catch ex1 As APIClientException
            HandleAPIClientException(ex1)

        Catch ex As Exception
            DataErrorText = ex.Message
        End Try
        Return Nothing
    End Function
    Function getLastErrorMessage() As String
        Return DataErrorText
    End Function

    ''' <summary>
    ''' Only the current company's cache is cleared; other opened companies keep theirs.
    ''' </summary>
    Sub ResetAllCache()
        DataErrorText = ""
        If sage200Companies.ContainsKey(current_OLECode) Then
            sage200Companies(current_OLECode).ResetAllCache()
        End If
    End Sub


    Function getCompanyName()
        Return current_OLECode & " " & curDB.CompanyName
    End Function
    ''' <summary>
    ''' Afterwards no company is current, and each one must be opened again.
    ''' </summary>
    Sub CloseDatabaseALL()
        DataErrorText = ""
        For Each kvp As KeyValuePair(Of String, sage200CompaniesClass) In sage200Companies
            kvp.Value.CloseDatabase()
        Next
        current_OLECode = ""
        sage200Companies.Clear()

    End Sub
    ''' <summary>
    ''' Returns True without change for a missing or empty code, or for the code already current.
    ''' The code is upper-cased first, so "abcd01" and "ABCD01" open the same company.
    ''' </summary>
    Function ChangeOrOpenCompany(CompanyCode As String, getDataAsync As Boolean) As Boolean
        'returns true if OK....
        DataErrorText = ""
        ChangeOrOpenCompany = True

        If IsNothing(CompanyCode) Then Exit Function
        If CompanyCode = "" Then Exit Function

        CompanyCode = UCase(CompanyCode)
        If CompanyCode = current_OLECode Then Exit Function

        If sage200Companies.ContainsKey(CompanyCode) Then
            current_OLECode = CompanyCode
            curDB = sage200Companies.Item(CompanyCode)
            current_SiteID = curDB.site_id
            current_CommpanyID = curDB.company_id
            ' An opened company is reused as is, but the API client is still rebuilt for the
            ' switched IDs.
            apiClient = Nothing
            checkCreateAPIClient()
            Exit Function
        End If

        ' The company list is reread from the API before searching, not taken from memory.
        If Not GetCompanyList(True) Then
            DataErrorText = "Could not get company list, did you log in?"
            ChangeOrOpenCompany = False
            Exit Function
        End If
        For Each C As sage200Company In sage200companyList
            If C.OLEcode = CompanyCode Then
                current_OLECode = CompanyCode
                Dim ncurDB As New sage200CompaniesClass
                ncurDB.site_id = C.site_id
                ncurDB.CompanyName = C.company_name
                ncurDB.company_id = C.company_id
                sage200Companies.Add(current_OLECode, ncurDB)
                curDB = ncurDB
                current_SiteID = ncurDB.site_id
                current_CommpanyID = ncurDB.company_id
                ' The client is dropped after the site and company IDs are switched, so the new
                ' one is built for this company.
                apiClient = Nothing
                checkCreateAPIClient()
                If getDataAsync Then getAsyncData()
                Return True
            End If
        Next
        DataErrorText = ("Could not find Company Code:" & CompanyCode)
        ChangeOrOpenCompany = False
    End Function
    Function ShowCompanySelection(ByRef CompanyName As String, ByRef CompanyCode As String, ByRef siteID As String) As Boolean
        'obsolete1?

        Dim frm As New frmCompanySelection
        ShowCompanySelection = False
        GetCompanyListToDisplay(frm.CompanyListView)
        frm.ShowDialog()

        If frm.retOk Then
            frm.Text = "Select Sage Line 50 Company"
            CompanyName = frm.ret_CompanyName
            CompanyCode = frm.ret_CopmanyCode
            siteID = frm.ret_CompanyPATH
            ShowCompanySelection = True
        End If
        frm = Nothing
    End Function
    ''' <summary>
    ''' Example: a company named "ab cd" appears as "ABCD01=ab cd". A list already in memory is used
    ''' without rereading.
    ''' </summary>
    Function GetCompanyCommaListToDisplay() As String

        GetCompanyCommaListToDisplay = "User has No access to any companies"
        If GetCompanyList(False) Then
            GetCompanyCommaListToDisplay = ""
            For Each C As sage200Company In sage200companyList
                With C
                    If GetCompanyCommaListToDisplay <> "" Then GetCompanyCommaListToDisplay &= ", "
                    GetCompanyCommaListToDisplay &= .OLEcode & "=" & .company_name
                End With
            Next
        End If
    End Function


    Private Function GetCompanyListToDisplay(list As ListView) As Boolean
        GetCompanyListToDisplay = False
        If GetCompanyList(True) = False Then Exit Function

        list.Items.Clear()
        For Each C As sage200Company In sage200companyList
            With C
                Dim Li As New ListViewItem
                Li.Text = .OLEcode
                Li.SubItems.Add(.company_name)
                Li.SubItems.Add(.site_id)
                list.Items.Add(Li)
            End With
        Next
    End Function
    ''' <summary>
    ''' Takes the first four characters of the name with spaces removed, upper-cased, plus a
    ''' two-digit counter. Example: "ab cd ef" gives "ABCD01"; if another entry already holds
    ''' ABCD01, the scan restarts with ABCD02. Entries not yet assigned a code hold an empty string,
    ''' so they never collide.
    ''' </summary>
    Private Function GetOLEcode(CompanyName As String) As String
        Dim cnt As Long = 1
        CompanyName = CompanyName.Replace(" ", "")
        Dim subst As String = UCase(Left(CompanyName, 4)) & Format(cnt, "00")
        While True
            For Each C As sage200Company In sage200companyList
                With C
                    If .OLEcode = subst Then
                        cnt += 1
                        subst = UCase(Left(CompanyName, 4)) & Format(cnt, "00")
                        Continue While
                    End If
                End With
            Next
            Exit While
        End While
        Return subst
    End Function
    Private Function GetCompanyList(reread As Boolean) As Boolean
        'returns true if OK
        GetCompanyList = False
        Try
            ' Without reread an existing list is returned as is; with reread it is always fetched
            ' again.
            If Not reread Then
                If Not IsNothing(sage200companyList) Then
                    GetCompanyList = True : Exit Function
                End If
            End If

            If IsNothing(sage200companyList) = False Then sage200companyList = Nothing
            DataErrorText = ""
            If Not IsNothing(sage200companyList) Then
                If reread = False And sage200companyList.Count > 0 Then
                    GetCompanyList = True
                    Exit Function
                End If
            End If
            checkCreateAPIClient()
            Dim apiResp As String = apiClient.Get("v1/sites")
            sage200companyList = JsonConvert.DeserializeObject(Of IEnumerable(Of sage200Company))(apiResp)

            'now add in the OLE access code
            For Each C In sage200companyList
                ' Codes are assigned in list order, so which of two similarly named companies gets
                ' 01 depends on the order the endpoint returns them.
                C.OLEcode = GetOLEcode(C.company_name)
            Next

            Return True
        Catch ex2 As AggregateException
            HandleAggregateException(ex2)
            Exit Function
        Catch ex1 As APIClientException
            HandleAPIClientException(ex1)
            Exit Function

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try
    End Function

End Class
