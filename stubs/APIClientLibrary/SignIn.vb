' Plain stand-in for the online accounts' sign-in: it holds the settings the library gives it and
' signs nobody in; the API replacement beside it needs no sign-in.
Namespace SageID.PublicClient
    Public Class AuthenticationProvider
        Public ClientID As String = ""
        Public Scope As String = ""
        Public IsSilent As Boolean
    End Class
End Namespace
