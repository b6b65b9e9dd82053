''' <summary>
''' Holds one company's site and company identifiers and its name, together with one instance of
''' each entity group. ResetAllCache tells each group in turn to drop its cache, and On Error Resume
''' Next lets the remaining groups reset even if one fails. The settings object is not reset, and
''' CloseDatabase does nothing.
''' </summary>
Public Class sage200CompaniesClass


    Public site_id As String
    Public company_id As String
    Public CompanyName As String
    Public gl As New SageLine200gl
    Public customer As New SageLine200Customer
    Public stock As New SageLine200stock
    Public supplier As New SageLine200Supplier
    Public transactions As New Sage200Transactions
    Public lookup As New Sage200lookup
    Public settings As New settingsClass

    Class settingsClass
        Public Property baseCurrencyCode As String
    End Class

    Public Sub ResetAllCache()
        On Error Resume Next
        customer.ResetAllCache()
        gl.ResetAllCache()
        stock.ResetAllCache()
        transactions.ResetAllCache()
        supplier.ResetAllCache()
        lookup.ResetAllCache()

    End Sub

    Public Sub CloseDatabase()
    End Sub

End Class
