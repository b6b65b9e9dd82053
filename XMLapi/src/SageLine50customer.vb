''' <summary>
''' What customers and suppliers share: their ledger record (SalesRecord or PurchaseRecord), a
''' cache of codes and names for validate and GetName, the account read by GetRecord, and the
''' defaults for new accounts that OpenDatabase loads.
''' </summary>
Public MustInherit Class SageLine50ledgerAccount
    Protected ows As Object
    Private ReadOnly recordName As String
    Private ReadOnly what As String
    Private listRead As Boolean = False
    Public recList As New Dictionary(Of String, String)
    Public rec As New SageLine50accountRec
    Public defaults As New SageLine50accountDefaults

    Protected Sub New(ByRef w As Object, ByVal recordName As String, ByVal what As String)
        ows = w
        Me.recordName = recordName
        Me.what = what
    End Sub

    ''' <summary>
    ''' Imports call this after adding accounts, so the next lookup sees them.
    ''' </summary>
    Public Sub ResetAllCache()
        recList.Clear()
        listRead = False
    End Sub

    ''' <summary>
    ''' A field's value, or dflt when the record lacks the field or holds no value in it.
    ''' </summary>
    Public Shared Function FieldOr(ByVal o As Object, ByVal name As String, ByVal dflt As Object) As Object
        Try
            Dim v As Object = o.Fields.Item(name).Value
            If v Is Nothing OrElse IsDBNull(v) Then Return dflt
            Return v
        Catch
            Return dflt
        End Try
    End Function

    Private Sub LoadRecsIfNeedBe()
        If listRead Then Exit Sub
        Dim o As Object = ows.CreateObject(recordName)
        If o.MoveFirst Then
            Do
                If FieldOr(o, "DELETED_FLAG", 0) = 0 Then
                    recList(CStr(o.Fields.Item("ACCOUNT_REF").Value)) = CStr(o.Fields.Item("NAME").Value)
                End If
            Loop Until Not o.MoveNext
        End If
        o = Nothing
        listRead = True
    End Sub

    Public Function validate(ByVal CellValue As String, ByRef DataErrorText As String) As Boolean
        LoadRecsIfNeedBe()
        validate = recList.ContainsKey(CellValue)
        If Not validate Then DataErrorText = what & " code '" & CellValue & "' is invalid."
    End Function

    ''' <summary>
    ''' "#INVALID" for an empty or unknown code.
    ''' </summary>
    Public Function GetName(ByVal Code As String) As String
        GetName = "#INVALID"
        If Code = "" Then Exit Function
        LoadRecsIfNeedBe()
        If recList.ContainsKey(Code) Then GetName = recList(Code)
    End Function

    ''' <summary>
    ''' The ledger record placed on the account, or Nothing.
    ''' </summary>
    Protected Function FindRecord(ByVal Code As String) As Object
        If Code = "" Then Return Nothing
        Dim o As Object = ows.CreateObject(recordName)
        o.Fields.Item("ACCOUNT_REF").Value = Code
        If o.Find(False) Then Return o
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the account into rec. With reRead False an account already in rec is not read again.
    ''' A code not found leaves rec as it was and returns False.
    ''' </summary>
    Public Function GetRecord(ByVal Code As String, Optional ByVal reRead As Boolean = True) As Boolean
        If Not reRead And Code <> "" And rec.Code = Code Then Return True
        Dim o As Object = FindRecord(Code)
        If o Is Nothing Then Return False
        Dim r As New SageLine50accountRec
        With r
            .Code = o.Fields.Item("ACCOUNT_REF").Value
            .Name = o.Fields.Item("NAME").Value
            ' CURRENCY counts from 0 for the base currency; the program counts from 1.
            .Currency = FieldOr(o, "CURRENCY", 0) + 1
            .DefaultTaxCode = FieldOr(o, "DEF_TAX_CODE", defaults.TaxCode)
            .Use_DefaultTaxCodeForSale = FieldOr(o, "USE_DEF_TAX_CODE", False)
            .DefaultNominalCode = FieldOr(o, "DEF_NOM_CODE", defaults.Nominal)
            .Use_DefaultNominalCodeForSale = FieldOr(o, "USE_DEF_NOM_CODE", False)
            .Department = FieldOr(o, "DEPT_NUMBER", defaults.Department)
            .PaymentDueDays = FieldOr(o, "PAYMENT_DUE_DAYS", 0)
            .Add5 = FieldOr(o, "ADDRESS_5", "")
            .DiscountPerc = FieldOr(o, "DISCOUNT_RATE", 0)
            .AdditionalDiscount = FieldOr(o, "ADDITIONAL_DISC_RATE", 0)
            .SettlementDisc = FieldOr(o, "SETTLEMENT_DISC_RATE", 0)
            .SettlementDueDays = FieldOr(o, "SETTLEMENT_DUE_DAYS", 0)
            .CountryCode = FieldOr(o, "COUNTRY_CODE", defaults.CountryCode)
        End With
        rec = r
        o = Nothing
        Return True
    End Function
End Class

''' <summary>
''' One customer or supplier account as the transaction import uses it.
''' </summary>
Public Class SageLine50accountRec
    Public Code As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' 1 is the base currency.
    ''' </summary>
    Public Currency As Long = 1
    Public DefaultTaxCode As Long = 0
    Public Use_DefaultTaxCodeForSale As Boolean = False
    Public DefaultNominalCode As String = ""
    Public Use_DefaultNominalCodeForSale As Boolean = False
    Public Department As Long = 0
    Public PaymentDueDays As Long = 0
    Public Add5 As String = ""
    Public DiscountPerc As Double = 0
    Public AdditionalDiscount As Double = 0
    Public SettlementDisc As Double = 0
    Public SettlementDueDays As Long = 0
    Public CountryCode As String = ""
End Class

''' <summary>
''' What a new customer or supplier gets for fields the import leaves empty.
''' </summary>
Public Class SageLine50accountDefaults
    Public CountryCode As String = "GB"
    Public DiscountPerc As Double = 0
    Public DiscountType As Long = 0
    Public Nominal As String = ""
    Public TaxCode As Long = 1
    ''' <summary>
    ''' As stored in a record: 0 is the base currency.
    ''' </summary>
    Public Currency As Long = 0
    Public Department As Long = 0
    Public Status As Long = 0
    Public termsAgreed As Boolean = False

    ''' <summary>
    ''' Reads the fields named prefix + COUNTRY_CODE, DISCOUNT_RATE, DISCOUNT_TYPE, NOM_CODE,
    ''' TAX_CODE, CURRENCY, DEPT_NUMBER, ACCOUNT_STATUS and TERMS_AGREED.
    ''' </summary>
    Public Sub Load(ByVal ctrl As Object, ByVal prefix As String, ByVal defaultNominal As String)
        Dim f = Function(n As String, d As Object) SageLine50ledgerAccount.FieldOr(ctrl, prefix & n, d)
        CountryCode = f("COUNTRY_CODE", "GB")
        DiscountPerc = f("DISCOUNT_RATE", 0)
        DiscountType = f("DISCOUNT_TYPE", 0)
        Nominal = f("NOM_CODE", defaultNominal)
        TaxCode = f("TAX_CODE", 1)
        Currency = f("CURRENCY", 0)
        Department = f("DEPT_NUMBER", 0)
        Status = f("ACCOUNT_STATUS", 0)
        termsAgreed = f("TERMS_AGREED", False)
    End Sub
End Class

Public Class SageLine50customer
    Inherits SageLine50ledgerAccount

    Public Sub New(ByRef w As Object)
        MyBase.New(w, "SalesRecord", "Customer")
    End Sub

    ''' <summary>
    ''' The customer's SalesRecord, for a project's Customer; Nothing for an unknown code.
    ''' </summary>
    Public Function getObj(ByVal Code As String) As Object
        Return FindRecord(Code)
    End Function

    ''' <summary>
    ''' Ages what the customer owes: T1 under Days1 days old, T2 under Days2, T3 under Days3, T4
    ''' under Days4, T5 the rest. Age runs from the transaction date, or from the due date when
    ''' ByDueDate is set. Credits, receipts, payments on account and discounts count against it.
    ''' Summary gets one line of the bands and the total.
    ''' </summary>
    Public Sub GetAgedDebt(ByVal AccCode As String, ByRef T1 As Double, ByRef T2 As Double, ByRef T3 As Double, ByRef T4 As Double, ByRef T5 As Double,
                           ByVal Days1 As Long, ByVal Days2 As Long, ByVal Days3 As Long, ByVal Days4 As Long, ByRef Summary As String, Optional ByVal ByDueDate As Boolean = False)
        T1 = 0 : T2 = 0 : T3 = 0 : T4 = 0 : T5 = 0
        Summary = ""
        Dim o As Object = FindRecord(AccCode)
        If o Is Nothing Then Exit Sub
        Dim names As New SageLine50transfuncs(ows)
        Dim h As Object = o.Link
        If h.MoveFirst Then
            Do
                Dim amt As Double = Math.Round(CDbl(h.Fields.Item("Net_Amount").Value) + CDbl(h.Fields.Item("Tax_Amount").Value) - CDbl(h.Fields.Item("Amount_Paid").Value), 2)
                If amt <> 0 Then
                    Select Case names.GetTransTypeName(h.Fields.Item("Type").Value)
                        Case "SC", "SR", "SA", "SD" : amt = -amt
                    End Select
                    Dim age As Long = DateDiff(DateInterval.Day, CDate(h.Fields.Item(If(ByDueDate, "DATE_DUE", "Date")).Value), Today)
                    If age < Days1 Then
                        T1 += amt
                    ElseIf age < Days2 Then
                        T2 += amt
                    ElseIf age < Days3 Then
                        T3 += amt
                    ElseIf age < Days4 Then
                        T4 += amt
                    Else
                        T5 += amt
                    End If
                End If
            Loop Until Not h.MoveNext
        End If
        h = Nothing
        o = Nothing
        Const m As String = "#,##0.00"
        Summary = "Current: " & Format(T1, m) & "   " & Days1 & " days: " & Format(T2, m) & "   " & Days2 & " days: " & Format(T3, m) &
                  "   " & Days3 & " days: " & Format(T4, m) & "   " & Days4 & "+ days: " & Format(T5, m) & "   Total: " & Format(T1 + T2 + T3 + T4 + T5, m)
    End Sub
End Class

Public Class SageLine50Supplier
    Inherits SageLine50ledgerAccount

    Public Sub New(ByRef w As Object)
        MyBase.New(w, "PurchaseRecord", "Supplier")
    End Sub
End Class
