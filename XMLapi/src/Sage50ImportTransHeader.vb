''' <summary>
''' Header of one imported transaction: the values doHeaderMapping reads, the account's defaults
''' it copies, and what the posting gives back (TransactionRef, THPayRecieptNumber).
''' </summary>
Public Class Sage50ImportTransHeader

    ''' <summary>
    ''' THTransType: invoices and credits (SI, SC, PI, PC), orders and quotes (SOR, SQU, POR),
    ''' receipts and payments on account (SR, SA) and bank transactions (BP, BR, CP, CR, VP, VR).
    ''' </summary>
    Public Enum transType
        NONE
        SI
        SC
        PI
        PC
        SOR
        SQU
        POR
        SR
        SA
        BP
        BR
        CP
        CR
        VP
        VR
    End Enum

    Public THTransactionType As String = ""
    Public GNTransactionType As transType = transType.NONE
    Public THAccountCode As String = ""
    Public THTransDate As Date = Today
    Public THDueDate As Date = Date.MinValue          ' MinValue: not given, the account's payment days apply
    Public THCustRef As String = ""
    Public THOrderNo As String = ""
    Public THProject As String = ""
    Public THCostCode As String = ""
    Private THCurrancy_ As Long = 0
    Public THCurrancySet As Boolean = False
    Public THExchangeRate As Double = 0
    Public THCarrNet As Double = 0
    Public THCarrNomCode As String = ""
    Public THCarrTaxCode As Long = 0
    Public THCarrTax As Double = 0
    Public THCarrDepartment As Long = 0
    Public THNetDiscount As Double = 0
    Public THNetDiscDesc As String = ""
    Public THNetDiscount_TaxRate As Double = 0
    Public THNetDiscount_TaxCode As Object = 0
    Public THPayAmt As Double = 0
    Public THPayType As String = ""
    Public THPayRef As String = ""
    Public THPayNom As String = ""
    Public THPayRecieptNumber As String = ""
    Public TransactionRef As String = ""               ' number the accounts gave the posted transaction

    ' copied from the customer or supplier record
    Public AccDefaultTaxCode As Object = 0
    Public AccUse_DefaultTaxCode As Boolean = False
    Public AccDefaultNominalCode As String = ""
    Public AccUse_DefaultNominalCode As Boolean = False
    Public AccDepartment As Object = 0
    Public AccCurrency As Long = 1
    Public PaymentDaysAdd As Long = 0
    Public AccName As String = ""
    Public AccPostCodeForDisplay As String = ""
    Public AccAccountDiscount As Double = 0
    Public AccAdditionalDiscount As Double = 0
    Public AccSettlementDisc As Double = 0
    Public AccSettlementDueDays As Long = 0
    Public AccEcflg As Object = 0

    Public Flg_NoAccountCode As Boolean = False
    Public Flg_TransactionHasStock As Boolean = False
    Public Flg_allowNegativeValues As Boolean = False
    Public Flg_UsesInclusiveTax As Boolean = False

    ''' <summary>
    ''' Currency number, 1 = base currency. Setting it marks the currency as set.
    ''' </summary>
    Public Property THCurrancy As Long
        Get
            Return THCurrancy_
        End Get
        Set(value As Long)
            THCurrancy_ = value
            THCurrancySet = True
        End Set
    End Property

    ''' <summary>
    ''' Sets GNTransactionType from THTransactionType; False for a type not listed in transType.
    ''' </summary>
    Public Function GetIsValidType() As Boolean
        If Not [Enum].TryParse(Trim(THTransactionType), True, GNTransactionType) Or IsNumeric(THTransactionType) Then GNTransactionType = transType.NONE
        Return GNTransactionType <> transType.NONE
    End Function

    Public ReadOnly Property GNTransactionTypeString As String
        Get
            Return GNTransactionType.ToString
        End Get
    End Property

    ''' <summary>
    ''' Sales side (a customer account): SI, SC, SOR, SQU, SR, SA and the receipts BR, CR, VR.
    ''' </summary>
    Public Function GetIsSalesSide() As Boolean
        Select Case GNTransactionType
            Case transType.SI, transType.SC, transType.SOR, transType.SQU, transType.SR, transType.SA, transType.BR, transType.CR, transType.VR
                Return True
        End Select
        Return False
    End Function

    Public ReadOnly Property Flg_GetIsCustomer As Boolean
        Get
            Return GetIsSalesSide()
        End Get
    End Property

    Public Function GetIsAnOrder() As Boolean
        Return GNTransactionType = transType.SOR Or GNTransactionType = transType.SQU Or GNTransactionType = transType.POR
    End Function
End Class

''' <summary>
''' Kept on transactionObj50Class for a stock adjustment after an invoice; no import sets it.
''' </summary>
Public Class Sage50ImportTransPIA_PostAdjustment
End Class
