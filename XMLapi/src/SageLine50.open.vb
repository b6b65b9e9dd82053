Partial Public Class SageLine50

  ''' <summary>
  ''' The release year of the engine createSageDataObjectObject made, e.g. 2026 for version 32.
  ''' </summary>
  Public SageCompileVersion As Long = 0

  ''' <summary>
  ''' The workspace Connect succeeded on. CloseDatabase drops oWS, so a workspace built later is
  ''' never taken for a connected one.
  ''' </summary>
  Private connectedWS As Object = Nothing

  ''' <summary>
  ''' Opens a company given by its code from GetCompanyList (e.g. DEMO01) or by its data path.
  ''' Without a user name, the one remembered for the code is used. When Connect refuses, the
  ''' log-in box is shown, unless serviceLevel is set. On failure errorString holds the reason.
  ''' </summary>
  Public Function OpenDatabase(ByVal CompanyCodeOrPath As String, ByRef errorString As String, ByVal serviceLevel As Boolean, ByVal UserName As String, ByVal Password As String) As Boolean
    errorString = ""
    LastErrorPosition2 = "OpenDatabase stage 1"
    If CompanyCodeOrPath = "" Then
      errorString = "No company given"
      Return False
    End If

    ' Already open: nothing to do. Another company open: it is closed first.
    If Not connectedWS Is Nothing Then
      If connectedWS Is oWS Then
        If UCase(CompanyCodeOrPath) = sysSettings.CompCode Or UCase(CompanyCodeOrPath) = UCase(sysSettings.PATH) Then Return True
        CloseDatabase()
      End If
      connectedWS = Nothing
    End If

    initiateToolkit()
    If oWS Is Nothing Then
      errorString = "The Sage 50 data objects could not be started"
      Return False
    End If

    ' A cached list may not hold a company added since, so a miss rereads it once.
    Dim idx As Integer = FindCompanyInList(CompanyCodeOrPath, False)
    If idx < 0 Then idx = FindCompanyInList(CompanyCodeOrPath, True)
    If idx < 0 Then
      errorString = "Company '" & CompanyCodeOrPath & "' not found"
      Return False
    End If
    Dim code As String = CompanyList_OLEcode(idx)
    Dim name As String = CompanyList_Name(idx)
    Dim path As String = CompanyList_Path(idx)

    LastErrorPosition2 = "OpenDatabase stage 2"
    If UserName = "" Then UserNameandPasswordFromRegisteryGet(code, UserName, Password)
    Dim asked As Boolean = False
    Do Until oWS.Connect(path, UserName, Password, My.Computer.Name)
      errorString = "Could not open " & name & ": " & oSDO.LastError.Text
      If serviceLevel Then Return False
      If asked Then MsgBox(errorString, MsgBoxStyle.Exclamation, "Sage 50")
      Dim changeCo As Boolean = False
      sysSettings.CompanyName = name ' shown in the log-in box
      If Not GetUserNameAndPassFromUser(code, UserName, Password, path, changeCo) Then
        sysSettings.CompanyName = ""
        If Not changeCo Then Return False
        ShowCompanySelection(name, code, path, False)
      End If
      asked = True
    Loop
    errorString = ""
    connectedWS = oWS

    With sysSettings
      .CompanyName = name
      .CompCode = code
      .PATH = path
      .username = UserName
      .password = Password
      .version = CStr(AccountsAppVersion)
    End With
    CurrentOLECode = code
    CurrnetCompanyPathOpened = path
    CurrentUserName = UserName
    curDB.CompanyList_Name = name
    curDB.CompanyList_Path = path

    LastErrorPosition2 = "OpenDatabase stage 3"
    LoadCompanySetup()
    Return True
  End Function

  ''' <summary>
  ''' Index in the company lists of a code or a path (either case), or -1.
  ''' </summary>
  Private Function FindCompanyInList(ByVal CompanyCodeOrPath As String, ByVal reread As Boolean) As Integer
    If Not GetCompanyList(reread) Then Return -1
    For i As Integer = 0 To CompanyList_Name.Count - 1
      If CompanyList_OLEcode(i) = UCase(CompanyCodeOrPath) Or UCase(CompanyList_Path(i)) = UCase(CompanyCodeOrPath) Then Return i
    Next
    Return -1
  End Function

  ''' <summary>
  ''' Module switches, VAT scheme and the defaults for new customers and suppliers, from the
  ''' company's ControlData. A field the company lacks keeps the value given here.
  ''' </summary>
  Private Sub LoadCompanySetup()
    Try
      Dim ctrl As Object = oWS.CreateObject("ControlData")
      ctrl.Read(1)
      sysSettings.MODSW_CharityEnabled = SageLine50ledgerAccount.FieldOr(ctrl, "MODSW_CharityEnabled", 0)
      job.defaults.MODSW_CostingEnabled = SageLine50ledgerAccount.FieldOr(ctrl, "MODSW_CostingEnabled", False)
      vat.defaults.MODSW_VATcashAccounting = SageLine50ledgerAccount.FieldOr(ctrl, "MODSW_VATcashAccounting", 0)
      vat.defaults.VAT_SCHEME_FLAG = SageLine50ledgerAccount.FieldOr(ctrl, "VAT_SCHEME_FLAG", 0)
      vat.defaults.FLAT_RATE_VAT_PERCENT = SageLine50ledgerAccount.FieldOr(ctrl, "FLAT_RATE_VAT_PERCENT", 0)
      customer.defaults.Load(ctrl, "CUST_DEF_", gl.GetControlAccount(SageLine50gl.controlAccountTypes.sdoNtDefaultSales))
      supplier.defaults.Load(ctrl, "SUPP_DEF_", "")
      ctrl = Nothing
    Catch ex As Exception
      Tools.logs.LogErrorMessage("Reading company setup of " & sysSettings.CompanyName & ": " & ex.Message)
    End Try
  End Sub

End Class
