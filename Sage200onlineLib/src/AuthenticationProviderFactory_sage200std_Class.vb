' Sets up a SageID authentication provider with a client ID, a scope and interactive sign-in, and
' hands it out through GetProvider.
Imports SageID.PublicClient

Friend Class AuthenticationProviderFactory_sage200std_Class

    ''' <summary>
    ''' Shared, so each new instance overwrites the provider all instances return.
    ''' </summary>
    Private Shared _provider As AuthenticationProvider

    Public Sub New()
        _provider = New AuthenticationProvider
        _provider.ClientID = "YOUR_CLIENT_ID"
        _provider.Scope = "YOUR_SCOPE"
        _provider.IsSilent = False
    End Sub

    Public Function GetProvider() As AuthenticationProvider
        Return _provider
    End Function

End Class
