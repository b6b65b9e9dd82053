' Reads the stock settings record from v1/stock_settings once and exposes two of its flags as
' properties. Each property getter calls LoadRecsIfNeedBe, so the first read of either property
' triggers the fetch and later reads use the stored values until ResetAllCache clears alreadyRead.
Imports APIClientLibrary
Imports Newtonsoft.Json

Public Class SageLine200stock_settings
    Inherits Sage200CommonEntityBig

    Private Class stock_settings
        Public Property id As Long
        Public Property use_multiple_locations As Boolean
        Public Property profit_percent_of_revenue As Boolean
        Public Property date_time_updated As DateTime
    End Class
    Private use_multiple_locationsV As Boolean
    ''' <summary>
    ''' The setter writes only the stored field; if settings have not yet been read, the next Get
    ''' fetches them and overwrites the set value.
    ''' </summary>
    Public Property use_multiple_locations As Boolean
        Get
            LoadRecsIfNeedBe()
            Return use_multiple_locationsV
        End Get
        Set(value As Boolean)
            use_multiple_locationsV = value
        End Set
    End Property
    Private profit_percent_of_revenueV As Boolean
    Public Property profit_percent_of_revenue As Boolean
        Get
            LoadRecsIfNeedBe()
            Return profit_percent_of_revenueV
        End Get
        Set(value As Boolean)
            profit_percent_of_revenueV = value
        End Set
    End Property

    ''' <summary>
    ''' Cleared by ResetAllCache, so the next property read fetches the settings again.
    ''' </summary>
    Private alreadyRead As Boolean = False

    Sub New()
        MyBase.objName = "Stock Settings"
        MyBase.jsonEndPoint = "v1/stock_settings"
    End Sub

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        alreadyRead = False
    End Sub

    ''' <summary>
    ''' Always returns 0; its effect is filling the two stored flags, and errors go to DataErrorText
    ''' rather than being thrown.
    ''' </summary>
    Private Function LoadRecsIfNeedBe() As Long
        DataErrorText = ""
        LoadRecsIfNeedBe = 0
        If alreadyRead Then
        Else
            Try
                Dim ret As String = ""
                checkCreateAPIClient()
                ret = apiClient.Get(jsonEndPoint)
                If ret <> "" Then
                    Dim recs = JsonConvert.DeserializeObject(Of IEnumerable(Of stock_settings))(ret)
                    ' Only the first record is used; an empty list leaves both flags at their
                    ' current values, False by default.
                    If recs.Count > 0 Then
                        use_multiple_locations = recs(0).use_multiple_locations
                        profit_percent_of_revenue = recs(0).profit_percent_of_revenue
                    End If
                    ' Set only when the response was non-empty, so an empty response or an
                    ' exception makes the next property read try again.
                    alreadyRead = True
                End If
            Catch ex As AggregateException
                HandleAggregateException(ex)
            Catch ex As APIClientException
                HandleAPIClientException(ex)
            Catch ex As Exception
                DataErrorText = ex.Message
            End Try

        End If
    End Function


End Class
