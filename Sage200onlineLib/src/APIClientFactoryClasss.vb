Imports APIClientLibrary
Imports SageID.PublicClient

''' <summary>
''' Builds the API client for the edition in use, signed in through that edition's
''' authentication provider.
''' </summary>
Public Class APIClientFactoryClasss
    Public Function CreateNew(useSageExtraElseStd As Boolean) As APIClient
        Dim provider As AuthenticationProvider
        If useSageExtraElseStd Then
            provider = New AuthenticationProviderFactory_sage200extra_Class().GetProvider()
        Else
            provider = New AuthenticationProviderFactory_sage200std_Class().GetProvider()
        End If
        Return New APIClient(provider)
    End Function
End Class
