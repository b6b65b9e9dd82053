' Manages one Sage 50 SDK engine and one workspace. It tries engine versions from the newest down,
' creates the workspace and the helper objects that share it, and opens, closes and switches
' companies. Company lists sit in three parallel ArrayLists of name, path and a generated short
' code, filled from the engine or from the multi-company source, and the lookup and display
' methods match entries by a shared index. A company switch must reset the helper caches before
' CloseDatabase, because CloseDatabase sets those helpers to Nothing. Other routines keep
' per-company logins in the current user's registry, read user names from a company's access file,
' and turn packed date strings into dates.
Partial Public Class SageLine50


#Region "SETTINGS VARS"
  ''' <summary>
  ''' Lowest engine number that getSageEngineAndSetVersionNo tries when stepping down. It is also
  ''' the first case in registerSDO3rdPartyIntegration.
  ''' </summary>
  Private Const BotSageVersionNumber As Integer = 17
  ''' <summary>
  ''' Newest engine number to try first. getSageEngineAndSetVersionNo overwrites it with the number
  ''' that actually produced an engine.
  ''' </summary>
  Public AccountsAppVersion = 32
  ''' <summary>
  ''' Late-bound engine object from createSageDataObjectObject; it is Nothing until a version loads
  ''' and after CloseDatabase.
  ''' </summary>
  Public oSDO
  ''' <summary>
  ''' Late-bound workspace created on oSDO; every helper object below is built around this one
  ''' instance.
  ''' </summary>
  Public oWS
#End Region

  ''' <summary>
  ''' Settings of the company now open. CloseDatabase clears only CompanyName; CloseDatabaseALL also
  ''' clears CompCode.
  ''' </summary>
  Public sysSettings As New sage50settings
  Public Class sage50settings
    Public CompanyName As String = ""
    Public CompanyNameInSettings As String = ""
    Public PATH As String = ""
    Public CompCode As String = ""
    Public username As String = ""
    Public password As String = ""
    Public reportDSN As String = ""
    Public version As String = ""
    Public CurFinancialYear As Long = 0
    Public MODSW_modules As String = ""
    Public ForeignTraderEnabled As Boolean = False
    Public homeCurrency As Long = -1
    Public MODSW_CharityEnabled As Long = 0
    Public nonTaxableTaxCode As String = ""
    Public CompanyDet_Email As String = ""
    Public Default_BaseCurrency As Long = 0
    Public SW_BudgetingType As Long = 0
    Public Deafult_CreditCardDepartment As Long = 0
    Public Label_Departments As String = ""
    Public Label_FixedAssets As String = ""
    Public Date_LastAuditDate As Date
    Public Label_ProductDescDiscountA As String = ""
    Public Label_ProductDescDiscountB As String = ""
    Public Label_ProductDescDiscountC As String = ""
    Public Label_ProductDescDiscountD As String = ""
    Public Label_ProductDescDiscountE As String = ""
    Public Default_CountyCode As String = ""

  End Class

  Public exceptionHandler As New zsage50exceptionHandler
  Public ToolkitVersion As String = ""
  Public customer As SageLine50customer
  Public currency As SageLine50currency
  Public gl As SageLine50gl
  Public job As SageLine50job
  Public stock As SageLine50stock
  Public supplier As SageLine50Supplier
  Public vat As SageLine50vatCode
  Public asset As SageLine50Asset
  Public sundry As SageLine50sundry
  Public country As SageLine50county
  Public functions As SageLine50Ztest
  Public trans As SageLine50transfuncs
  ''' <summary>
  ''' Holds a copy of the company list name and path, which CloseDatabaseALL blanks.
  ''' </summary>
  Public curDB As New curDBclass
  Public CurrentOLECode As String = ""
  Public CurrnetCompanyPathOpened As String = ""
  Public CurrentUserName As String = ""
  ''' <summary>
  ''' Code of the company that was open before the first ChangeCompany. UnchangeComany returns to
  ''' it, and an empty value means no switch is pending.
  ''' </summary>
  Private MainCompanyCode As String = ""
  Public exportFormat_dp As Long = 2
  Public exportFormat_True As String = "1"
  Public exportFormat_False As String = "0"
  Public exportFormat_Date As String = "yyyy-MM-dd"
  ''' <summary>
  ''' File name read by whatVersionOfSage inside a company folder.
  ''' </summary>
  Private Const SetupDta As String = "setup.dta"
  ''' <summary>
  ''' Folder name appended to the demonstration and practice data paths in GetCompanyList.
  ''' </summary>
  Private Const AccData As String = "ACCDATA"


  ''' <summary>
  ''' Calls every helper's cache reset. Each helper must exist at that moment, so this has to run
  ''' before CloseDatabase sets them to Nothing, never after.
  ''' </summary>
  Public Sub ResetAllCache()
    customer.ResetAllCache()
    currency.ResetAllCache()
    gl.ResetAllCache()
    job.ResetAllCache()
    stock.ResetAllCache()
    supplier.ResetAllCache()
    vat.ResetAllCache()
    asset.ResetAllCache()
    sundry.ResetAllCache()
    country.ResetAllCache()
    functions.ResetAllCache()
    trans.ResetAllCache()
  End Sub

#Region "DATABASE MAINTANENCE"


  ''' <summary>
  ''' Closes the database and resets internal vairiables to empty
  ''' </summary>
  Public Sub CloseDatabase()
    ' Disconnect and helper teardown happen only when a workspace exists, so calling this twice is
    ' harmless.
    If Not oWS Is Nothing Then
      oWS.Disconnect()
      oWS = Nothing
      customer = Nothing
      currency = Nothing
      gl = Nothing
      job = Nothing
      stock = Nothing
      supplier = Nothing
      vat = Nothing
      asset = Nothing
      sundry = Nothing
      country = Nothing
      functions = Nothing
      trans = Nothing
    End If
    oSDO = Nothing
    ' Clearing the flag makes the next initiateToolkit call build a new engine workspace and fresh
    ' helpers.
    CreatedWorkSpace = False
    sysSettings.CompanyName = ""
  End Sub
  

  ''' <summary>
  ''' The one workspace holds the one open company, so this closes it and forgets which company
  ''' was open and which one UnchangeComany would go back to.
  ''' </summary>
  Public Sub CloseDatabaseALL()
    CloseDatabase()
    connectedWS = Nothing
    MainCompanyCode = ""
    sysSettings.CompCode = ""
    CurrentOLECode = ""
    CurrnetCompanyPathOpened = ""
    CurrentUserName = ""
    curDB.CompanyList_Name = ""
    curDB.CompanyList_Path = ""
  End Sub

  ''' <summary>
  ''' Text for display. With no company code set, it reads the code from setting cell A14 and
  ''' returns "CODE Name", using the list lookup. Otherwise it returns "CODE - Name" from the
  ''' current settings, so the two branches use different separators.
  ''' </summary>
  Public Function getCompanyName()
    Dim CompCodeA As String
    If Globals.acc.sysSettings.CompCode = "" Then
      CompCodeA = Globals.sheetSettings.GetSettingByRangeNoConversion("A14")
      Return CompCodeA & " " & getCompanyNameFromCode(CompCodeA)
    Else
      Return Globals.acc.sysSettings.CompCode & " - " & Globals.acc.sysSettings.CompanyName
    End If
  End Function

  Public Sub CloseAndOpenAgain()
    ' The path is saved before CloseDatabase and passed as the first argument of OpenDatabase,
    ' with no user name or password.
    Dim sPath As String = sysSettings.PATH
    Dim o As String = ""
    CloseDatabase()
    OpenDatabase(sPath, o, False, "", "")
  End Sub

  ''' <summary>
  ''' Returns True without doing anything when the code is Nothing, empty, or already current
  ''' (compared after upper-casing). Otherwise the result is whatever OpenDatabase returns, and
  ''' errorString receives its message.
  ''' </summary>
  Public Function ChangeCompany(ByVal CompanyCode As String, ByRef errorString As String) As Boolean
    errorString = ""
    ChangeCompany = True
    If IsNothing(CompanyCode) = False Then
      If CompanyCode = "" = False Then
        CompanyCode = UCase(CompanyCode)
        If CompanyCode = Globals.acc.sysSettings.CompCode = False Then
          Dim sPath As String = sysSettings.PATH
          ' Only the first switch records the original company. After switching A to B to C,
          ' UnchangeComany still goes back to A.
          If MainCompanyCode = "" Then
            MainCompanyCode = Globals.acc.sysSettings.CompCode
          End If
          ' The new code is stored before the close and open, so it is already current while
          ' OpenDatabase runs.
          Globals.acc.sysSettings.CompCode = CompanyCode
          ' The cache reset comes before CloseDatabase because the helpers are still alive at this
          ' point.
          ResetAllCache()
          CloseDatabase()
          ChangeCompany = OpenDatabase(CompanyCode, errorString, False, "", "")
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Returns to the company saved by the first ChangeCompany. It does nothing when no switch was
  ''' made or that company is already current. Open errors are collected and then ignored.
  ''' </summary>
  Public Sub UnchangeComany()
    If MainCompanyCode = "" = False Then
      If MainCompanyCode = Globals.acc.sysSettings.CompCode = False Then
        ResetAllCache()
        Dim s As String = MainCompanyCode
        ' The saved code is cleared before reopening, so a later ChangeCompany records a new
        ' starting company.
        MainCompanyCode = ""
        ResetAllCache()
        CloseDatabase()
        Dim errorString As String = ""
        OpenDatabase(s, errorString, False, "", "")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the engine and workspace once. If no engine version loads, it exits without setting
  ''' CreatedWorkSpace, so the next call tries again.
  ''' </summary>
  Private Sub initiateToolkit()
    If Not CreatedWorkSpace Then
      If getSageEngineAndSetVersionNo() = False Then
        Exit Sub
      End If
      ' The workspace is named after this computer.
      oWS = oSDO.Workspaces.Add(My.Computer.Name)

      ' Each helper gets the same workspace, so they all act on whichever company that workspace
      ' has open.
      customer = New SageLine50customer(oWS)
      currency = New SageLine50currency(oWS)
      gl = New SageLine50gl(oWS)
      job = New SageLine50job(oWS)
      stock = New SageLine50stock(oWS)
      supplier = New SageLine50Supplier(oWS)
      vat = New SageLine50vatCode(oWS)
      asset = New SageLine50Asset(oWS)
      sundry = New SageLine50sundry(oWS)
      country = New SageLine50county(oWS)
      functions = New SageLine50Ztest(oWS)
      trans = New SageLine50transfuncs(oWS)
      CreatedWorkSpace = True
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Returns the first byte of the company's setup file as a number from 0 to 255, or 0 when the
  ''' file is absent. Only one byte is read.
  ''' </summary>
  Public Function whatVersionOfSage(ByVal CompPATH As String) As Long
    'a.	If the Setup.dta file is missing or the file cannot be accessed, then the current version is invalid.
    'b.	If the file exists then the File record will contain two bytes.
    'i.	The first byte contains a validation code that depends on the version.
    'ii.	The second byte contains what we need to create the OLE engine i.e. therefore the version. We are not interested in the rest of the file information.
    'c.	Version	First Byte Value	Version created	Engine Level	Version number
    ' 16.0.	Hex C6 (binary 1100-0110)	25th October 2008	40	15.5 / 16.0
    ' 16.5.	Hex C7 (binary 1100-0111)	19th November 2008	41	16.5
    ' 17.0.	Hex C8 (binary 1100-1000)	23rd June 2009	    42	17.0
    ' 17.5.	Hex C9 (binary 1100-1001) 5th December 2009	43	17.5
    ' 18.0.	Hex CA (Binary 1100-1010) 4th May 2010	    44	18.0
    ' 19.5.	Hex CB (Binary 1100-1011) 12th April 2011	  45	19.5
    ' 20.0.	Hex CC (Binary 1100-1100) 8th April 2012	  46	20.0

    Dim SetupDataPath As String = CompPATH & "\" & SetupDta        ''DATA IN MAIN DIR ON WINDOWS 7
    Dim SageVerionNumber As Long = 0
    If My.Computer.FileSystem.FileExists(SetupDataPath) Then 'if v12
      Dim SetupReader As IO.BinaryReader = New IO.BinaryReader(New IO.StreamReader(SetupDataPath).BaseStream)
      Dim bte As Byte() = SetupReader.ReadBytes(1)
      SageVerionNumber = bte(0)
      SetupReader.Close()

    End If
    Return SageVerionNumber
  End Function

  ''' <summary>
  ''' Guards initiateToolkit. CloseDatabase resets it to False.
  ''' </summary>
  Dim CreatedWorkSpace As Boolean = False
  ''' <summary>
  ''' Set when the 64-bit fix path was taken or no engine version could be created.
  ''' getCompanyNameFromCode then returns an empty string at once.
  ''' </summary>
  Dim failedToOpenToolkit As Boolean = False




  ''' <summary>
  ''' Base data folder passed to GetCompanies; the demonstration and practice folders are looked up
  ''' beneath it.
  ''' </summary>
  Public SoftwareDataPath As String
  ''' <summary>
  ''' Returns a new engine for version numbers 27 to 32 and records the matching compile year. Any
  ''' other number returns Nothing, so the caller's step-down loop moves on. When the 64-bit check
  ''' fails, no engine is created and the ByRef flag tells the caller to stop searching.
  ''' </summary>
  Private Function createSageDataObjectObject(ByVal AccountsAppVersion As Long, ByRef failedToSetup64bits As Boolean)
    ' Progress marker kept for error reporting, tagged with the version being tried.
    LastErrorPosition2 = "createSageObject: " & AccountsAppVersion
    Dim PostTran64 As New WelneNex64
    failedToSetup64bits = False
    createSageDataObjectObject = Nothing
    If PostTran64.fix64bitVersionIfNeedbe(AccountsAppVersion) Then
      Select Case AccountsAppVersion
        Case 27
          createSageDataObjectObject = New SageDataObject270.SDOEngine
          SageCompileVersion = 2021
        Case 28
          createSageDataObjectObject = New SageDataObject280.SDOEngine
          SageCompileVersion = 2022
        Case 29
          createSageDataObjectObject = New SageDataObject290.SDOEngine
          SageCompileVersion = 2023
        Case 30
          createSageDataObjectObject = New SageDataObject300.SDOEngine
          SageCompileVersion = 2024
        Case 31
          createSageDataObjectObject = New SageDataObject310.SDOEngine
          SageCompileVersion = 2025
        Case 32
          createSageDataObjectObject = New SageDataObject320.SDOEngine
          SageCompileVersion = 2026
      End Select
    Else
      ' Tells the user about the registry change, starts the admin fix from the local working
      ' folder, and sets the global flag that makes GetCompanyList bail out. The user is then
      ' asked to restart.
      MsgBox("You are running a 64 bit version of Excel" & vbCrLf & vbCrLf & "In order to talk with Sage 50 SDK, WelneNex needs to alter the registry, which requires Admin rights." & vbCrLf & vbCrLf & "When asked, please grant these rights", MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Excel 64 bit")
      PostTran64.runFix64bitAsAdmin(Globals.settings.LocalWokingDirectory)
      failedToSetup64bits = True
      Globals.settings.couldNotOpenToolkitbeacuseOf64Bits = True
      MsgBox("Now please close Excel and restart it again.   Thank you...", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Excel 64 bit")
    End If

    PostTran64 = Nothing
  End Function

  'Also changes AccountsAppVersion so CloseAndOpenAgain reopens against last working version
  Public Function getSageEngineAndSetVersionNo() As Boolean
    ' Errors are ignored throughout, so a failed engine creation continues at the next statement
    ' instead of throwing.
    On Error Resume Next
    getSageEngineAndSetVersionNo = False
    Dim i As Long
    Dim forceVersionNo = Globals.settings.AccountsAppVersioForceVersionNo

    ' A forced version above 16 is tried first. If it gives no engine, a message is shown and the
    ' normal search continues from AccountsAppVersion.
    If (forceVersionNo > 16) Then
      oSDO = createSageDataObjectObject(forceVersionNo, failedToOpenToolkit)

      If failedToOpenToolkit Then
        Return False
      End If

      If Not IsNothing(oSDO) Then
        AccountsAppVersion = forceVersionNo
        Return True
      Else
        MsgBox("The registry key to force WelneNex into a specific version has been set to " & forceVersionNo & ", but it does not appear to be installed." & vbCrLf & vbCrLf & "Please remove registry key HKEY_CURRENT_USER\Software\PostTran50\Settings\forceVersionNo" & vbCrLf & vbCrLf & "WelneNex will use the latest version of Sage 50", vbOKOnly + vbInformation, "WelneNex")
      End If
    End If

    ' Steps down from the current AccountsAppVersion to the lowest supported number. For example,
    ' with 32 failing and 31 working, AccountsAppVersion becomes 31, so later calls start from 31.
    For i = AccountsAppVersion To BotSageVersionNumber Step -1


        oSDO = createSageDataObjectObject(i, failedToOpenToolkit)

      ' A failed 64-bit setup stops the search at once, because every other version would go
      ' through the same check.
      If failedToOpenToolkit Then
        Return False
      End If

      If Not IsNothing(oSDO) Then
        AccountsAppVersion = i
        Return True
      End If
    Next i

    ' Reached only when no version in the range gave an engine. It opens an upgrade page and marks
    ' the toolkit as failed for later lookups.
    MsgBox("WelneNex will attempt to connect to any version from V" & BotSageVersionNumber & " to " & Globals.acc.AccountsAppVersion & " but failed to find the Sage 50 SDK in the registery." & vbCrLf & "" & vbCrLf & "Do you have Sage 50 installed?" & vbCrLf & vbCrLf & "Upgrade page will be shown in your web browser...", vbOKOnly + vbInformation, "WelneNex")
    tools.Internet.OpenURLInBrowser("https://www.vendor-updates.example/Sage-50/Download-Install/Upgrade")
    failedToOpenToolkit = True
    getSageEngineAndSetVersionNo = False
  End Function

#Region "LIST OF COMPANIES"
  'How Posttran can use this object is covered in the SDK sample code and help file available in the SDO-Sage cafe.To do this a company document does not need to be opened.

  Public Function getCompanyNameFromCode(ByVal CompanyCode As String) As String

    ' Returns nothing once the toolkit is known to be unusable, which avoids re-entering the
    ' engine setup and its messages.
    If failedToOpenToolkit Then
      Return ""
    End If
    LastErrorPosition2 = "getCompanyNameFromCode:initiateToolkit:done"
    tools.logs.debugPrintLine("getCompanyNameFromCode:initiateToolkit:Done", , , , , , , , , , , 1024000)

    ' Uses the cached list unless it is missing or flagged as changed.
    GetCompanyList(False, False)
    LastErrorPosition2 = "OpenDatabase stage 1"

    'Return the found company
    Dim CompanyNum As Long = 0
    For CompanyNum = 0 To CompanyList_Name.Count - 1
      ' Matches either the company path, without regard to case, or the generated short code,
      ' which is stored in upper case. Either form of identifier therefore finds the name.
      If UCase(CompanyList_Path.Item(CompanyNum)) = UCase(CompanyCode) Or CompanyList_OLEcode(CompanyNum) = UCase(CompanyCode) Then
        Return Trim(CompanyList_Name.Item(CompanyNum))
      End If
    Next CompanyNum

    Return "" ' not found
  End Function
  ''' <summary>
  ''' Builds "CODE=Name, CODE=Name" from the cached list. If the list cannot be obtained, it returns
  ''' a sentence saying no company is accessible.
  ''' </summary>
  Public Function GetCompanyCommaListToDisplay() As String
    Dim RetList As String = "User has No access to any companies"
    If GetCompanyList(False, False) Then
      RetList = ""
      Dim CompanyNum As Long = 0
      Dim CompName As String = ""
      For CompanyNum = 0 To CompanyList_Name.Count - 1
        CompName = Trim(CompanyList_Name.Item(CompanyNum))
        If RetList <> "" Then
          RetList = RetList & ", "
        End If


        RetList += CompanyList_OLEcode(CompanyNum) & "=" & CompName
      Next CompanyNum
    End If

    Return RetList 'done

  End Function

  ''' <summary>
  ''' Walks every bank record. The result is True as soon as a bank uses a different currency from
  ''' the first bank. homeCurrency receives the currency of the bank whose reference equals
  ''' Default_CashSalesBank, or -1 if none matches.
  ''' </summary>
  Public Function IsForeignTraderEnabledFromBankAccounts(ByVal Default_CashSalesBank As String, ByRef homeCurrency As Integer) As Boolean
    homeCurrency = -1

    IsForeignTraderEnabledFromBankAccounts = False

    LastErrorPosition2 = "IsForeignTraderEnabledFromBankAccounts stage 1"
    Dim ListOfCurrencies As String = ""
    Dim FirstCurrency As Long = -1

    Dim oBanks As Object 'bank record
    ' The workspace must already exist; this reads bank records through it.
    oBanks = oWS.CreateObject("BankRecord")
    LastErrorPosition2 = "IsForeignTraderEnabledFromBankAccounts stage 2"


    If oBanks.MoveFirst Then
      Dim code As String
      Dim curNum As Long
      Do
          code = oBanks.Fields.Item("ACCOUNT_REF").Value
          ' The stored currency field is shifted up by one. Fields of 0, 0 and 2 become 1, 1 and
          ' 3, and the 3 differs from the first value, 1, so the result becomes True.
          curNum = oBanks.Fields.Item("CURRENCY").Value + 1

          ListOfCurrencies = ListOfCurrencies & "Ref:" & code & " " & oBanks.Fields.Item("Name").Value & " " & curNum & vbCrLf
          If FirstCurrency = -1 Then
            FirstCurrency = curNum
            ' The log text built here stays in a local variable and is not returned.
            ListOfCurrencies = ListOfCurrencies & "Set CurrencyOfFirstAccount=" & FirstCurrency & vbCrLf
          End If

          If IsForeignTraderEnabledFromBankAccounts = False Then
            ' Once True is reached it stays True, and later records only update homeCurrency.
            If FirstCurrency = curNum = False Then
              IsForeignTraderEnabledFromBankAccounts = True
              ListOfCurrencies = ListOfCurrencies & "Set IsForeignTraderEnabledFromBankAccounts=true " & curNum & vbCrLf
            End If
          End If
          If code = Default_CashSalesBank Then
            homeCurrency = curNum
          End If

      Loop Until Not oBanks.MoveNext
    Else
      ' With no bank records, the result stays False and homeCurrency stays -1.
      MsgBox("No bank accounts setup at present.  WelneNex will treat as single currency company.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "WelneNex")
    End If
    oBanks = Nothing

  End Function




#End Region


  ''' <summary>
  ''' Returns True only when this call performs the registration. If the engine is already
  ''' registered, or the version has no case below, it returns False. Exceptions are swallowed and
  ''' also give False.
  ''' </summary>
  Public Function registerSDO3rdPartyIntegration() As Boolean
    registerSDO3rdPartyIntegration = False
    Try
      If oSDO.IsRegistered Then
      Else
        tools.logs.debugPrintLine("Attempting 3rd party ON")

        ' Every case from the lowest supported number through 26 makes the same Register call.
        ' Higher engine numbers fall to Case Else and do nothing.
        Select Case Globals.acc.AccountsAppVersion
          Case BotSageVersionNumber
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 18 'v13
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 19 'v14
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 20 'v15
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 21 'v16
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 22
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 23
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 24
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 25
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If
          Case 26
            If oSDO.Register("SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WelneNex", "Northwind Software Co", 11) Then
              tools.logs.debugPrintLine("THIRD PARTY TURNED ON")
              registerSDO3rdPartyIntegration = True
            End If

          Case Else

        End Select
      End If

    Catch ex As Exception

    End Try
  End Function

  ''' <summary>
  ''' Shows the login dialog for one company. It returns True only when the user presses OK. If the
  ''' user asks for another company instead, ChangeCompanyFlg is set and the result is False.
  ''' </summary>
  Private Function GetUserNameAndPassFromUser(ByVal CompCode As String, ByRef UserName As String, ByRef Pasword As String, ByVal OpenCompany As String, ByRef ChangeCompanyFlg As Boolean) As Boolean
    Dim p_frqSage50CompanyLogIn As New frmSage50CompanyLogIn
    ChangeCompanyFlg = False
    GetUserNameAndPassFromUser = False
    With p_frqSage50CompanyLogIn
      .Text = "Login Sage 50 Company"
      .InpCompany.Text = sysSettings.CompanyName
      .populateUserList(OpenCompany)

      .ShowDialog()

      If .retOK = "OK" Then
        UserName = .txtUserTxt 'needs to be login name not user basename eg VIC vs Acounts Manager
        Pasword = .txtPassword.Text
        ' Remembered logins are saved under this company's code and also under ZMAINCODE, which
        ' UserNameandPasswordFromRegisteryGet falls back to for companies that have no entry.
        If .chkRemember.Checked Then
          UserNameandPasswordFromRegisterySet(CompCode, UserName, Pasword, False) 'save the setting in the registry against the OLE FileNumber
          UserNameandPasswordFromRegisterySet("ZMAINCODE", UserName, Pasword, False) 'also save setting as OLE_ZMAINCODE as main login will use when swittching back company
        Else
          ' Unticking the option blanks only this company's entry; the ZMAINCODE fallback stays.
          UserNameandPasswordFromRegisterySet(CompCode, "", "", True) 'delete password settings
        End If
        GetUserNameAndPassFromUser = True
      Else
        If .retOK = "CHANGE" Then ChangeCompanyFlg = True   'user asked to change company
      End If

    End With
    p_frqSage50CompanyLogIn = Nothing
  End Function

  ''' <summary>
  ''' Treats a folder as a company folder only if a BANK.DTA file exists directly inside it.
  ''' </summary>
  Public Function validateCompanyPATH(ByVal PATH As String) As Boolean
    Return My.Computer.FileSystem.FileExists(PATH & "\" & "BANK.DTA")
  End Function

  Public Function GetCompanyListToDisplay(ByVal list As ListView) As Boolean
    GetCompanyListToDisplay = False
    ' Always rereads the list, then fills three columns: short code, name and path.
    If GetCompanyList(True) Then
      list.Items.Clear()
      Dim itm As ListViewItem
      Dim CompanyNum As Long = 0
      For CompanyNum = 0 To CompanyList_Name.Count - 1
        itm = New ListViewItem
        itm.Text = CompanyList_OLEcode.Item(CompanyNum)
        itm.SubItems.Add(CompanyList_Name.Item(CompanyNum))

        itm.SubItems.Add(CompanyList_Path.Item(CompanyNum))
        list.Items.Add(itm)
      Next CompanyNum

    End If
  End Function

  ''' <summary>
  ''' The three lists are parallel: index i in each describes the same company, so every add and
  ''' clear must touch all three.
  ''' </summary>
  Public CompanyList_Name As New ArrayList
  Public CompanyList_Path As New ArrayList
  Public CompanyList_OLEcode As New ArrayList
  ''' <summary>
  ''' Fills the three lists. The cache is kept only when more than one company is already held and
  ''' nothing forces a reread. With zero or one company, every call rereads. forceAreadFromSage50
  ''' skips the multi-company source and asks the engine directly.
  ''' </summary>
  Public Function GetCompanyList(ByVal reread As Boolean, Optional ByVal forceAreadFromSage50 As Boolean = False) As Boolean

    GetCompanyList = False
    If reread = False Then
      If multiPost.HasA4_CompanyListChanged() Then reread = True
    End If
    If CompanyList_Name.Count > 1 And reread = False Then
      GetCompanyList = True
    Else

      Dim row, c As Object
      Try
        ' The engine and workspace must exist before GetCompanies can be called.
        initiateToolkit()

        ' After the 64-bit fix path, the engine cannot be used until a restart, so this returns
        ' False without touching the lists.
        If Globals.settings.couldNotOpenToolkitbeacuseOf64Bits Then
          GetCompanyList = False
          Exit Function
        End If
        GetCompanyList = False
        ' The lists are cleared before codes are generated, because GetOLEcode checks uniqueness
        ' only against entries added so far.
        CompanyList_Name.Clear()
        CompanyList_Path.Clear()
        CompanyList_OLEcode.Clear()
        If multiPost.isMultiCompanyListEnabled() And forceAreadFromSage50 = False Then
          If multiPost.PopulateMultiCompanyList(CompanyList_OLEcode, CompanyList_Name, CompanyList_Path) = False Then
            Return False
          Else
            GetCompanyList = True
          End If

        Else

          ' Short codes depend on the order GetCompanies returns companies in, so a reordered list
          ' can give a company a different code.
          c = oSDO.GetCompanies(SoftwareDataPath)
          row = c.MoveFirst
          Dim newCount As Long = 1
          Dim code As String = ""

          For i As Integer = 1 To c.Count
            code = GetOLEcode(row.Name)
            CompanyList_Name.Add(Trim(row.Name))
            CompanyList_Path.Add(Trim(row.Path))
            CompanyList_OLEcode.Add(code)
            tools.logs.debugPrintLine("Add Company:" & code & " " & row.Path & " - " & row.Name)
            row = c.MoveNext
            newCount += 1
          Next

          'add demo in


          Dim PATH As String = SoftwareDataPath & "\" & "DemoData\" & AccData
          ' Demonstration and practice folders are added only if they exist under the data path,
          ' with fixed names. Those names match the prefixes checked by isDemoCompany.
          Dim newFile As String = "Demonstration Data"
          If My.Computer.FileSystem.DirectoryExists(PATH) Then
            code = GetOLEcode(newFile)
            CompanyList_Name.Add(newFile)
            CompanyList_Path.Add(PATH)
            CompanyList_OLEcode.Add(code)
            newCount += 1
            tools.logs.debugPrintLine("Add Company:" & PATH & " - " & newFile)
          End If

          PATH = SoftwareDataPath & "\" & "Practice\" & AccData
          newFile = "Practice Data"
          If My.Computer.FileSystem.DirectoryExists(PATH) Then
            code = GetOLEcode(newFile)
            CompanyList_Name.Add(newFile)
            CompanyList_Path.Add(PATH)
            CompanyList_OLEcode.Add(code)
            newCount += 1
            tools.logs.debugPrintLine("Add Company:" & PATH & " - " & newFile)
          End If
          GetCompanyList = True
        End If
      Catch ex As Exception
        ' Any failure is shown to the user and the function returns False. The lists may be left
        ' partly filled.
        MsgBox(ex.ToString)
      Finally

        row = Nothing
        c = Nothing

      End Try
    End If

  End Function

  ''' <summary>
  ''' Looks up a name by short code, upper-casing the input because stored codes are upper case. It
  ''' returns "#INVALID" for an empty or unknown code.
  ''' </summary>
  Public Function GetName(ByVal Code As String) As String
    GetName = "#INVALID"
    If Code = "" Then Exit Function
    Dim CompanyNum As Long = 0
    For CompanyNum = 0 To CompanyList_OLEcode.Count - 1
      If UCase(Code) = CompanyList_OLEcode(CompanyNum) Then   'Because path may actually be a share or some other location it is not enough to store just the path. We must store the Acc Code against the path in the registery and then use this code to show the path in the form
        Return CompanyList_Name.Item(CompanyNum)
      End If
    Next CompanyNum
  End Function

  ''' <summary>
  ''' Returns two lines, code with name and then path, for the first matching code, or an empty
  ''' string.
  ''' </summary>
  Public Function RecordToText(ByVal Code As String) As String
    RecordToText = ""
    If Code = "" Then Exit Function
    Dim CompanyNum As Long = 0
    For CompanyNum = 0 To CompanyList_OLEcode.Count - 1
      If UCase(Code) = CompanyList_OLEcode(CompanyNum) Then   'Because path may actually be a share or some other location it is not enough to store just the path. We must store the Acc Code against the path in the registery and then use this code to show the path in the form
        RecordToText = "ComanyCode:" & CompanyList_OLEcode(CompanyNum) & ", " & CompanyList_Name.Item(CompanyNum) & vbCrLf
        RecordToText = RecordToText & "PATH:" & CompanyList_Path.Item(CompanyNum) & vbCrLf
        Exit For
      End If
    Next CompanyNum
  End Function

  ''' <summary>
  ''' Filters companies by code prefix, or by name substring ignoring case. One match returns "CODE,
  ''' Name" directly, whatever andReturnCommaName says, and no match returns an empty string.
  ''' Several matches open a picker with the first one preselected.
  ''' </summary>
  Public Function SearchForTyedSoFar(ByVal TyedSoFar As String, ByVal WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False) As String
    Dim RetStr As String = ""

    SearchForTyedSoFar = ""
    ' Empty input returns at once, so the whole list is never shown for nothing typed.
    If TyedSoFar = "" Then Exit Function   'prevent from showing whole database as user has typed nothing yet
    GetCompanyList(False, False)
    Dim SelectCompanyRecord As New frmDisplayList2Col
    SelectCompanyRecord.ListViewBox.Items.Clear()
    Dim itm As ListViewItem
    Dim c As String = ""
    Dim n As String = ""
    Dim count As Long = 0
    Dim ItemNum As String = ""
    Dim nloop As Long = 0
    Dim LEN_str As Integer = Len(TyedSoFar)
    Dim strKey As String = UCase(TyedSoFar)
    For nloop = 0 To CompanyList_OLEcode.Count - 1
      ' The typed text is upper-cased, so the prefix test matches the upper-case stored codes.
      If Left(CompanyList_OLEcode.Item(nloop), LEN_str) = strKey Or InStr(CompanyList_Name.Item(nloop), strKey, CompareMethod.Text) > 0 Then
        If count = 0 Then ItemNum = CompanyList_OLEcode.Item(nloop)
        itm = New ListViewItem
        itm.Text = CompanyList_OLEcode.Item(nloop)

        If count = 0 Then
          itm.Selected = True
        End If
        itm.SubItems.Add(CompanyList_Name.Item(nloop))

        SelectCompanyRecord.ListViewBox.Items.Add(itm)
        count = count + 1
      End If
    Next nloop
    If count = 1 Then
      Return ItemNum & ", " & GetName(ItemNum)
    End If
    If count = 0 Then

      Return RetStr

    End If

    With SelectCompanyRecord
      .Text = WindowTitle
      .ShowDialog()
      If .retOk Then
        RetStr = .ret_Code
        If andReturnCommaName Then
          RetStr = RetStr & ", " & GetName(RetStr)
        End If
      End If
    End With
    SelectCompanyRecord = Nothing
    Return RetStr
  End Function

  ''' <summary>
  ''' Builds a code from the first four letters of the name, spaces removed and upper-cased, plus a
  ''' two-digit counter. "Acme Trading" gives ACME01, and if ACME01 is already in the list the next
  ''' try is ACME02. Names shorter than four letters give shorter stems, such as "Ab" giving AB01.
  ''' </summary>
  Private Function GetOLEcode(ByVal CompanyName As String) As String
    GetOLEcode = ""
    Dim CompanyNumber As Long = 1
    CompanyName = CompanyName.Replace(" ", "")
    Dim tmpCode As String = UCase(Left(CompanyName, 4)) & Format(CompanyNumber, "00")

    Dim CompanyNum As Long = 0
    Again:
    ' Each collision raises the counter and restarts the scan from the top, so the returned code
    ' differs from every code already listed.
    For CompanyNum = 0 To CompanyList_OLEcode.Count - 1
      If CompanyList_OLEcode(CompanyNum) = tmpCode Then
        CompanyNumber = CompanyNumber + 1
        tmpCode = UCase(Left(CompanyName, 4)) & Format(CompanyNumber, "00")
        GoTo Again
      End If
    Next CompanyNum
    GetOLEcode = tmpCode
  End Function

#Region "LOGED IN USERS"
  'https://cafesdo.sage.com/forums/topic/display-a-list-of-logged-in-users-on-a-vba-form/

  Public Function getUserAndLoggedInList(ByVal CompanyPath As String, Optional ByVal DoDebugStuff As Boolean = False) As String
    getUserAndLoggedInList = ""
    ' Reads the company's access file for user names and the queue file for who is logged in. It
    ' returns entries ending in "|", with " -- Logged In" appended for active users, or an empty
    ' string if the access file is missing.
    Dim accessFile As String = CompanyPath & "\" & "ACCESS.DTA"
    Dim QueueFile As String = CompanyPath & "\" & "QUEUE.DTA"

    Dim text As String = ""


    Dim DebugUsers As String = ""
    Dim InUsers As String = ""
    Dim QueueData As String = ""
    If My.Computer.FileSystem.FileExists(accessFile) Then

      Dim fileData As String = ""
      Dim InUsersStr As String = ""
      Dim start As Long = 0
      Dim count As Long = 0
      Dim LastWasU As Boolean = False
      Dim LastWasE As Boolean = False
      Dim LastWasMalFormed As Boolean = False
      tools.file.ReadFileToText(accessFile, fileData)
      ' The queue file holds the users now logged in, each name after a NUL.
      tools.file.ReadFileToText(QueueFile, InUsersStr)
      count = Len(fileData)
      For start = 1 To count
        Dim chr1 As String = Strings.Mid(fileData, start, 1)
        Dim Chr3 As String = Strings.Mid(fileData, start, 3)
        ' A name is assumed to end just before two spaces followed by NUL. Forty characters
        ' starting 30 before the marker are cut out, stripped of hidden characters and trimmed.
        If Chr3 = "  " & Chr(0) Then
          'need to watch out that this is actually not trailing spaces.
          If LastWasMalFormed = False Then
            Dim usr1 As String = Trim(tools.Text.StripHidden(Strings.Mid(fileData, start - 30, 40), 0))

            If checkForShite(usr1) Then
              ' A user counts as logged in when the queue text holds a NUL directly followed by
              ' that name, compared without regard to case.
              If InStr(InUsersStr, Chr(0) & usr1, CompareMethod.Text) > 0 Then
                InUsers = InUsers & usr1 & " -- Logged In" & "|"
              Else
                InUsers = InUsers & usr1 & "|"
              End If
              If DoDebugStuff Then DebugUsers = DebugUsers & start & vbCrLf
            End If
            ' Both marker checks share this flag, and each one resets it when its own pattern does
            ' not match at the current position.
            LastWasMalFormed = True
          End If
        Else
          LastWasMalFormed = False
        End If

        ' Second marker form, NUL NUL followed by character code 4. The slice here starts one
        ' position earlier, 31 characters back.
        If Chr3 = Chr(0) & Chr(0) & Chr(4) Then
          'need to watch out that this is actually not trailing spaces.
          If LastWasMalFormed = False Then
            Dim usr1 As String = Trim(tools.Text.StripHidden(Strings.Mid(fileData, start - 31, 40), 0))

            If checkForShite(usr1) Then
              If InStr(InUsersStr, Chr(0) & usr1, CompareMethod.Text) > 0 Then
                InUsers = InUsers & usr1 & " -- Logged In" & "|"
              Else
                InUsers = InUsers & usr1 & "|"
              End If
              If DoDebugStuff Then DebugUsers = DebugUsers & start & vbCrLf
            End If
            LastWasMalFormed = True
          End If
        Else
          LastWasMalFormed = False
        End If

        ' In debug mode it also builds a readable dump, keeping printable characters and
        ' collapsing each run of NULs into a single "|".
        If DoDebugStuff Then
          If Asc(chr1) > 31 And Asc(chr1) < 128 Then
            text = text & chr1
            LastWasE = False
          Else
            If Asc(chr1) = 0 Then
              If LastWasE = False Then
                text = text & "|"
                LastWasE = True
              Else
              End If
            End If
          End If
        End If
      Next

      ' Debug only: collects 40-character slices around each "XZZX" marker found in the access
      ' data.
      If DoDebugStuff Then
        For start = 1 To count - 5
          Dim chr1 As String = Strings.Mid(fileData, start, 1)
          Dim Chr4 As String = Strings.Mid(fileData, start, 4)
          If Chr4 = "XZZX" Then
            QueueData = QueueData & Strings.Mid(fileData, start - 4, 40) & vbCrLf
          End If
        Next
      End If
    End If

    ' The three debug dumps are written to fixed files on the system drive.
    If DoDebugStuff Then
      tools.file.WriteTextToFile("C:\Log.txt", text, -1, -1)
      tools.file.WriteTextToFile("C:\Log_UsersData.txt", QueueData, -1, -1)
      tools.file.WriteTextToFile("C:\Log_UsersData2.txt", DebugUsers, -1, -1)
    End If

    Return InUsers
  End Function

  ''' <summary>
  ''' Accepts a candidate name only if it is not empty, not a single space, and has no control
  ''' character or code 63.
  ''' </summary>
  Function checkForShite(ByVal fieldFound As String) As Boolean
    If fieldFound <> "" And fieldFound <> " " And ContainsChars63(fieldFound) = False Then
      Return True
    Else
      Return False
    End If
  End Function

  ' 63 is a badly formatted character. Just a way to seperate data in the Sage files
  Public Function ContainsChars63(ByVal Text As String) As Boolean
    ' Returns True on the first character below 32 or equal to 63, the question mark. Empty text,
    ' and any runtime error, give False.
    On Error GoTo ErrorOccured
    If Len(Text) > 0 Then
      Dim start As Integer
      For start = 1 To Len(Text)
        If Asc(Strings.Mid(Text, start, 1)) < 32 Or Asc(Strings.Mid(Text, start, 1)) = 63 Then
          'Asc 0-31 is special characters for the file structure or its just a badly formatted char (63)
          Return True
        End If
      Next start
    End If


ErrorOccured:
    Return False
  End Function

#End Region


#Region "PASSWORD MANAGEMENT"
  ''' <summary>
  ''' Reads the saved login for a company code and decrypts the password. If no user name is stored
  ''' for that code, it falls back to the ZMAINCODE entry written by the login dialog.
  ''' </summary>
  Public Sub UserNameandPasswordFromRegisteryGet(ByVal OLEcode As String, ByRef UserName As String, ByRef Password As String)
    UserName = Tools.Registry.getLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", OLEcode & "usr")
    Password = Tools.Encript.Dycript(Tools.Registry.getLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", OLEcode & "pas"))
    If UserName = "" Then
      UserName = Tools.Registry.getLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", "ZMAINCODE" & "usr")
      Password = Tools.Encript.Dycript(Tools.Registry.getLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", "ZMAINCODE" & "pas"))
    End If
  End Sub


  ''' <summary>
  ''' Writes the user name and the encrypted password under the code's value names. An empty user
  ''' name is ignored unless AllowReset is set, which lets empty values overwrite a saved login.
  ''' Errors are ignored.
  ''' </summary>
  Public Sub UserNameandPasswordFromRegisterySet(ByVal OLEcode As String, ByRef UserName As String, ByRef Password As String, ByVal AllowReset As Boolean)
    On Error Resume Next
    If UserName <> "" Or AllowReset Then
      Tools.Registry.SaveLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", OLEcode & "usr", UserName)
      Tools.Registry.SaveLocalUser("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass", OLEcode & "pas", Tools.Encript.Encript(Password))
    End If
  End Sub

  ''' <summary>
  ''' Deletes the whole saved-login subkey, removing every company's entry and the ZMAINCODE
  ''' fallback.
  ''' </summary>
  Public Sub UserNameandPasswordFromRegisterySetALL()
    On Error Resume Next
    Tools.Registry.DeleteLocalUserSubKey("Software\" & Globals.settingsRegNameOnServer & "\Settings\UserPass")
  End Sub


  ''' <summary>
  ''' Prefix test on the open company's name, ignoring case. It covers the demonstration and
  ''' practice names GetCompanyList adds, plus one more sample company name.
  ''' </summary>
  Public Function isDemoCompany() As Boolean
    Return sysSettings.CompanyName.ToUpper.StartsWith("DEMONSTRATION") Or sysSettings.CompanyName.ToUpper.StartsWith("PRACTICE D") Or sysSettings.CompanyName.ToUpper.StartsWith("STATIONARY & COMPUTER")
  End Function

#End Region

  ''' <summary>
  ''' Parses an eight-character year, month, day string through DateSerial. Empty, all-zero,
  ''' space-containing or control-led input returns the default set on the next line, and so does
  ''' any parse error, which jumps to the end.
  ''' </summary>
  Public Function ConvertDate(ByVal CValue) As Date
    On Error GoTo Errord
    ConvertDate = #1/1/1900#
    If CValue = "" Or CValue = "00000000" Or InStr(CValue, " ") > 0 Then Exit Function ''bug in sage date format
    If Asc(Left(CValue, 1)) < 33 Then
      ConvertDate = #1/1/1900#
    Else
      ConvertDate = DateSerial(Left(CValue, 4), Mid(CValue, 5, 2), Right(CValue, 2))
    End If


Errord:
  End Function

  ''' <summary>
  ''' Shows the company picker. The ByRef outputs are changed only when the user confirms, so on
  ''' cancel the caller's values stay as they were.
  ''' </summary>
  Public Sub ShowCompanySelection(ByRef CompanyName As String, ByRef CompanyCode As String, ByRef CompanyPATH As String, ByVal noCompaniesInList As Boolean)
    Dim CompanySelection As New frmCompanySelection
    CompanySelection.ShowDialog()
    If CompanySelection.retOk Then
      CompanySelection.Text = "Select Sage Line 50 Company"
      CompanyName = CompanySelection.ret_CompanyName
      CompanyCode = CompanySelection.ret_CopmanyCode
      CompanyPATH = CompanySelection.ret_CompanyPATH
    End If
    CompanySelection = Nothing
  End Sub
End Class
