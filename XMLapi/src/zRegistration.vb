''' <summary>
''' The licence as the program asks about it. Every answer comes from the licence client
''' GardetiaServer (norvoTroServer), which is made here on first use when the main form has not
''' made it yet. Nothing is registered until that client has read a licence from its server.
''' </summary>
Public Class zRegistration

    Private ReadOnly Property server As norvoTroServer
        Get
            If IsNothing(GardetiaServer) Then GardetiaServer = New norvoTroServer(settings.settingsRegName, MainDir)
            Return GardetiaServer
        End Get
    End Property

    ''' <summary>
    ''' Reads the licence (from its file, renewing with the server) and asks for registration when
    ''' there is none.
    ''' </summary>
    Public Function IsRegistered() As Boolean
        Return server.IsRegistered()
    End Function

    ''' <summary>
    ''' The Pro licence (export) is the licence's first flag, as the main form shows it.
    ''' </summary>
    Public Function IsPro() As Boolean
        Return server.Flag1
    End Function

    Public ReadOnly Property IsOnTrial As Boolean
        Get
            Return server.OnDemo
        End Get
    End Property

    ''' <summary>
    ''' True only when the open Sage 50 company is one of the demonstration companies; the online
    ''' applications have none.
    ''' </summary>
    Public ReadOnly Property areWeUsingDemoCompany As Boolean
        Get
            If settings.AccountsAppID = "50" And Not IsNothing(acc) Then Return acc.isDemoCompany()
            Return False
        End Get
    End Property

    Public Function getLicenseID() As String
        Return server.LicenseNo
    End Function

    Public Function getLicenseID2() As String
        Return server.LicenseNo & " " & server.CompanyName
    End Function

    Public Function getLicenseSummary() As String
        Return server.SummaryOfRegistration
    End Function

End Class

''' <summary>
''' The customer's account with the licence server.
''' </summary>
Public Class zRegistrationV2

    ''' <summary>
    ''' Opens the licence server's account and billing page for this licence.
    ''' </summary>
    Public Function openAccountInBrowser() As Boolean
        If IsNothing(GardetiaServer) Then GardetiaServer = New norvoTroServer(settings.settingsRegName, MainDir)
        GardetiaServer.ChargeForLicense(True, settings.AccountsAppID)
        Return True
    End Function

    ''' <summary>
    ''' A reseller (promo) code can only be checked by the licence server, which offers no such
    ''' check to this client: the code is refused and Output says why.
    ''' </summary>
    Public Function CheckResellerCode(code As String, ByRef Output As String) As Boolean
        If Trim(code) = "" Then
            Output = "Please enter a promo code."
        Else
            Output = "The promo code '" & code & "' could not be checked with the licence server."
        End If
        Return False
    End Function

End Class

''' <summary>
''' Posting to several companies from one list. No multi-company list is set up in this
''' program, so Sage's own company list is always used.
''' </summary>
Public Class zMultiPost

    Public Function HasA4_CompanyListChanged() As Boolean
        Return False
    End Function

    Public Function isMultiCompanyListEnabled() As Boolean
        Return False
    End Function

    Public Function PopulateMultiCompanyList(CompanyList_OLEcode As ArrayList, CompanyList_Name As ArrayList, CompanyList_Path As ArrayList) As Boolean
        Return False
    End Function

End Class
