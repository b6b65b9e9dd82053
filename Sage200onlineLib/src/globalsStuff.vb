Imports APIClientLibrary

''' <summary>
''' Shared state for the whole library: one API client and one error text for every entity and
''' company.
''' </summary>
Module globalsStuff
    Public Const SupportSendEMailAlsoTO As String = "support@vendor.example"
    Public Const FromEmail As String = "admin@vendor.example"
    Public Const SMTPServer As String = "localhost"
    Public LastErrorPosition As String  'so can get to ex.data('Cust Posn
    Public LastErrorPosition2 As String  'so can get to ex.data('Cust Posn
    Public Tools As New zzStuff
    Public logJsonFileName As String = ""
    Public current_SiteID As String = ""
    Public current_CommpanyID As String = ""
    Public current_OLECode As String = ""                   ' not used in SAGE200 stuff

    Public ApplicationName As String = "Sage online test"

    Public apiClient As APIClient
    Public DataErrorText As String = ""
    Public useSageExtraElseStd As Boolean = False
    Public APIClientFactory As New APIClientFactoryClasss

    Public cacheFolder As String = ""                 ' where we can cache data or just go to the end point
    Public cacheInxMins As Long = 0              ' in many cases, this would be cached for hours.
    ''' <summary>
    ''' The client is built once; SiteID and CompanyID are taken at that moment, so later changes to
    ''' current_SiteID or current_CommpanyID do not reach it while apiClient is set.
    ''' </summary>
    Public Sub checkCreateAPIClient()
        If IsNothing(apiClient) Then
            apiClient = APIClientFactory.CreateNew(useSageExtraElseStd)
            apiClient.SiteID = current_SiteID
            apiClient.CompanyID = current_CommpanyID
        End If

    End Sub
    Public Sub HandleAPIClientException(ex As APIClientException)
        ' The status code is written first as its value, then through ToString, with a line feed
        ' before the message.
        DataErrorText = "HttpStatus=" & ex.StatusCode & ", " & ex.StatusCode.ToString & Chr(10) & "Error=" & ex.Message
    End Sub
    Public Sub HandleAggregateException(ex As AggregateException)
        Dim s As String = String.Empty

        ' Only the first inner exception is reported; with no inner exceptions DataErrorText is
        ' left unchanged.
        For Each e In ex.InnerExceptions
            If TypeOf e Is APIClientException Then
                HandleAPIClientException(e)
            Else
                DataErrorText = e.Message
            End If
            Exit For
        Next

    End Sub

End Module
