''' <summary>
''' Posting of the transaction doHeaderMapping and importLine built: sales invoices and credits as
''' invoices (InvoicePost), orders and quotes (SopPost, PopPost), purchase invoices and credits to
''' the ledger (TransactionPost), receipts and payments on account, bank transactions through
''' PostBankPaymentTransaction2, and a payment given with THPayAmt after the transaction.
''' </summary>
Partial Public Class transactionObj50Class
    Inherits asage50BaseObjClass

    ''' <summary>
    ''' One line ready to post; the upper-case names are the posting item's field names.
    ''' </summary>
    Public Class transLinesObj
        ''' <summary>
        ''' importLine sets this to the 1-based line count only when TLProduct is mapped, so lines
        ''' without a product keep 0 in error positions and job costing.
        ''' </summary>
        Public RowNumber As Long = 0
        Public STOCK_CODE As String = ""
        Public DESCRIPTION As String = ""
        Public NOMINAL_CODE As String = ""
        ''' <summary>
        ''' Holds either the mapped value or the string Import_LineLogic assigns; every posting path
        ''' converts it with CInt(Val(CStr(...))), so text that does not start with a number posts
        ''' as code 0.
        ''' </summary>
        Public TAX_CODE As Object = 0
        Public TAX_RATE As Double = 0
        Public TAX_AMOUNT As Double = 0
        ''' <summary>
        ''' When True, Import_LineLogic keeps TAX_AMOUNT as given (times quantity for unit amounts)
        ''' instead of computing it from the rate.
        ''' </summary>
        Public TAX_FLAG_manual As Boolean = False
        Public QTY_ORDER As Double = 0
        Public UNIT_PRICE As Double = 0
        ''' <summary>
        ''' Set only on tax-inclusive lines, as the net divided by quantity.
        ''' </summary>
        Public UNIT_PRICE_before_Discount As Double = 0
        Public UNIT_OF_SALE As String = ""
        Public DEPT_NUMBER As Object = 0
        Public DUE_DATE As Object = Nothing
        Public COMMENT_1 As String = ""
        Public COMMENT_2 As String = ""
        Public JOB_REFERENCE As String = ""
        Public EXT_ORDER_REF As String = ""
        Public EXT_ORDER_LINE_REF As String = ""
        Public LineInformation As String = ""
        Public SERVICE_FLAG As Object = Nothing
        Public ADD_DISC_RATE As Double = 0
        ''' <summary>
        ''' Total discount for the line; on foreign-currency transactions Import_LineLogic divides
        ''' it by the exchange rate at the end.
        ''' </summary>
        Public TLDiscTotValue As Double = 0
        Public TLDiscPerc As Double = 0
        Public TLDiscValueSetFlg As Boolean = False
        Public TLDiscPercSetFlg As Boolean = False
        ''' <summary>
        ''' A non-zero value sends Import_LineLogic down the inclusive path, and PostDocument then
        ''' posts DISCOUNT_AMOUNT as 0.
        ''' </summary>
        Public TLTotIncluOfTax As Double = 0
        Public TLDonFund As Object = Nothing
        Public TLPayAmt As Double = 0                  ' gross, for PostBankPaymentTransaction2
        ''' <summary>
        ''' NetAfterDiscount is what posts as NET_AMOUNT and as each ledger split's net; the gap
        ''' between it and NetBeforeDiscount is the posted discount amount.
        ''' </summary>
        Public NetAfterDiscount As Double = 0
        Public NetBeforeDiscount As Double = 0
        Public BaseNetBeforeDiscount As Double = 0
        ''' <summary>
        ''' Set by importLine when a negative unit price or inclusive total is accepted because the
        ''' header allows negative values.
        ''' </summary>
        Public MakeNegativeLine As Boolean = False
        Public Project As String = ""
        Public CostCode As String = ""
        ' from the product record
        Public SktCost As Double = 0
        Public SktSTDSalePrice As Double = 0
        Public StkQtyFree As Double = 0
        Public StkQtyINStock As Double = 0
        Public Stkgl As String = ""
        ''' <summary>
        ''' The product's default tax code, used by Import_LineLogic when no tax code is mapped and
        ''' AccUse_DefaultTaxCode is off.
        ''' </summary>
        Public stTaxCode As Object = 0
    End Class

    ''' <summary>
    ''' Posts the transaction. False with ErrorMessage set when a posting fails; what was posted
    ''' before it stays posted and is named in the message. TestOnly stops before posting.
    ''' </summary>
    Public Function WelneNexaction(ByRef transStatus As zSage50TransactionStaus, ByRef ErrorMessage As String, TestOnly As Boolean) As Boolean
        Dim h As Sage50ImportTransHeader = ImportTransHeader
        ' Each posting step overwrites LastErrorPosition2 with its own name, so the value shows
        ' how far posting got.
        LastErrorPosition2 = "WelneNexaction stage 1"
        ' Read for the posting, the receipt matching and the confirmation file.
        If DoesFieldValueNeedUpdating("THCustRef", Status) Then h.THCustRef = GetLastValue()
        If DoesFieldValueNeedUpdating("THOrderNo", Status) Then h.THOrderNo = GetLastValue()
        ' THPayNom is read from the mapping only when still empty; the customer reference and
        ' order number are re-read whenever the mapping says so.
        If h.THPayNom = "" AndAlso DoesFieldValueNeedUpdating("THPayNom", Status) Then h.THPayNom = GetLastValue()
        ' An unset due date is the transaction date plus PaymentDaysAdd, e.g. 30 days after the
        ' transaction date for a value of 30.
        If h.THDueDate = Date.MinValue Then h.THDueDate = h.THTransDate.AddDays(h.PaymentDaysAdd)
        ' Returning here, after the header values are settled but before any posting object is
        ' created, leaves nothing posted.
        If TestOnly Then Return True

        Dim ok As Boolean
        Select Case h.GNTransactionType
            Case Sage50ImportTransHeader.transType.SI, Sage50ImportTransHeader.transType.SC
                ok = PostDocument("InvoicePost", transStatus, ErrorMessage)
                ' InvoicePost runs first, so when the ledger is also updated TransactionRef
                ' already holds the invoice number and PostToLedger can use it as INV_REF;
                ' PostedAs being set lets a ledger failure report that the invoice itself was
                ' posted.
                If ok And SW_UpdateLedgerOnInvoices Then
                    ok = PostToLedger(If(h.GNTransactionType = Sage50ImportTransHeader.transType.SI, 1, 2), transStatus, ErrorMessage)
                End If
            Case Sage50ImportTransHeader.transType.PI, Sage50ImportTransHeader.transType.PC
                ' Purchase invoices and credits go only to the ledger; PostToLedger then uses its
                ' first split as the transaction reference.
                ok = PostToLedger(If(h.GNTransactionType = Sage50ImportTransHeader.transType.PI, 6, 7), transStatus, ErrorMessage)
            Case Sage50ImportTransHeader.transType.SOR, Sage50ImportTransHeader.transType.SQU
                ok = PostDocument("SopPost", transStatus, ErrorMessage)
            Case Sage50ImportTransHeader.transType.POR
                ok = PostDocument("PopPost", transStatus, ErrorMessage)
            Case Sage50ImportTransHeader.transType.SR, Sage50ImportTransHeader.transType.SA
                If h.THPayAmt = 0 Then ErrorMessage = "THPayAmt: a receipt needs an amount" : Return False
                ' GNTransactionTypeString is the payType, so "SR" posts as TYPE 3 and "SA" as 4;
                ' afterwards the first split becomes the reference and the payment number is
                ' cleared, so ImportTransaction adds no Payment ref.
                ok = PostPayment(h.GNTransactionTypeString, transStatus, ErrorMessage)
                If ok Then h.TransactionRef = CStr(transStatus.FirstSplit) : h.THPayRecieptNumber = ""
                Return ok
            Case Else ' bank payments and receipts
                For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines
                    ' Each line's gross is its net after discount plus tax, e.g. 100 + 20 = 120.
                    kvp.Value.TLPayAmt = kvp.Value.NetAfterDiscount + kvp.Value.TAX_AMOUNT
                Next
                ok = PostBankPaymentTransaction2(0, CLng(Val(CStr(h.AccDefaultTaxCode))), h.GNTransactionTypeString, getTransLinesFirstDescription(), h.THCustRef, h.THPayNom)
                If Not ok Then ErrorMessage = "Bank transaction posting failed. Sage 50 Data Object Error:" & acc.oSDO.LastError.Text
                ' Mid from character 3 keeps everything after the first two characters, e.g.
                ' "XY57" gives "57".
                If ok Then h.TransactionRef = Mid(h.THPayRecieptNumber, 3) : h.THPayRecieptNumber = ""
                Return ok
        End Select
        ' Only the invoice, credit, purchase, order and quote cases get here, since the payment
        ' and bank cases return inside the Select.
        If Not ok Then Return False

        If h.THPayAmt <> 0 Then
            ' The payment is posted after the transaction, so a failure leaves the transaction
            ' posted and the message names its type and reference.
            If Not PostPayment(h.THPayType, transStatus, ErrorMessage) Then
                ErrorMessage = h.GNTransactionTypeString & h.TransactionRef & " was posted but its payment was not: " & ErrorMessage
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Invoice, credit, order or quote as a document: the header, one item per line, then Update.
    ''' </summary>
    Private Function PostDocument(postName As String, ByRef transStatus As zSage50TransactionStaus, ByRef ErrorMessage As String) As Boolean
        Dim h As Sage50ImportTransHeader = ImportTransHeader
        LastErrorPosition2 = "WelneNexaction " & postName & " header"
        Dim oPost As Object = acc.oWS.CreateObject(postName)
        ' Orders and quotes read their number back from ORDER_NUMBER; invoices and credits switch
        ' this to INVOICE_NUMBER.
        Dim numberField As String = "ORDER_NUMBER"
        Select Case h.GNTransactionType
            Case Sage50ImportTransHeader.transType.SI, Sage50ImportTransHeader.transType.SC
                numberField = "INVOICE_NUMBER"
                oPost.Header("INVOICE_DATE").Value = h.THTransDate
                ' 0 product invoice, 1 service invoice, 2 product credit, 3 service credit
                oPost.Header("INVOICE_TYPE_CODE").Value = If(h.GNTransactionType = Sage50ImportTransHeader.transType.SC, 2, 0) + If(h.Flg_TransactionHasStock, 0, 1)
                ' Marked posted only when WelneNexaction will follow this with PostToLedger under
                ' the same switch.
                oPost.Header("POSTED_CODE").Value = If(SW_UpdateLedgerOnInvoices, 1, 0)
                oPost.Header("ORDER_NUMBER").Value = h.THOrderNo
            Case Else
                oPost.Header("ORDER_DATE").Value = h.THTransDate
                oPost.Header("ORDER_TYPE").Value = If(h.GNTransactionType = Sage50ImportTransHeader.transType.SQU, 1, 0)  ' 1 quotation, 0 order
        End Select
        oPost.Header("ACCOUNT_REF").Value = h.THAccountCode
        oPost.Header("NAME").Value = h.AccName
        oPost.Header("CUST_ORDER_NUMBER").Value = h.THCustRef
        oPost.Header("DUE_DATE").Value = h.THDueDate
        oPost.Header("STATUS").Value = 0
        ' The currency index is THCurrancy minus 1, e.g. 3 gives 2; values of 0 and 1 leave the
        ' header's currency unset.
        If h.THCurrancy > 1 Then
            oPost.Header("CURRENCY").Value = CInt(h.THCurrancy - 1)
            oPost.Header("FOREIGN_RATE").Value = h.THExchangeRate
        End If
        If h.THCarrNet <> 0 Then
            oPost.Header("CARR_NET").Value = h.THCarrNet
            ' Carriage tax is rounded to two places here, while the carriage net is sent as given.
            oPost.Header("CARR_TAX").Value = Math.Round(h.THCarrTax, 2)
            oPost.Header("CARR_NOM_CODE").Value = h.THCarrNomCode
            oPost.Header("CARR_TAX_CODE").Value = h.THCarrTaxCode
            oPost.Header("CARR_DEPT_NUMBER").Value = h.THCarrDepartment
        End If
        If h.THNetDiscount <> 0 Then
            oPost.Header("NETVALUE_DISCOUNT").Value = h.THNetDiscount
            oPost.Header("NETVALUE_DISCOUNT_DESC").Value = h.THNetDiscDesc
        End If
        oPost.Header("SETTLEMENT_DISC_RATE").Value = h.AccSettlementDisc
        oPost.Header("SETTLEMENT_DUE_DAYS").Value = h.AccSettlementDueDays

        For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines
            Dim line As transLinesObj = kvp.Value
            LastErrorPosition2 = "WelneNexaction " & postName & " line " & line.RowNumber
            ' One item is added per transLines entry, in the dictionary's enumeration order.
            Dim oItem As Object = oPost.Items.Add
            With oItem
                .Fields("STOCK_CODE").Value = line.STOCK_CODE
                .Fields("DESCRIPTION").Value = line.DESCRIPTION
                .Fields("QTY_ORDER").Value = line.QTY_ORDER
                .Fields("UNIT_PRICE").Value = line.UNIT_PRICE
                .Fields("NET_AMOUNT").Value = Math.Round(line.NetAfterDiscount, 2)
                .Fields("TAX_AMOUNT").Value = Math.Round(line.TAX_AMOUNT, 2)
                .Fields("TAX_CODE").Value = CInt(Val(CStr(line.TAX_CODE)))
                .Fields("TAX_RATE").Value = line.TAX_RATE
                .Fields("NOMINAL_CODE").Value = line.NOMINAL_CODE
                .Fields("DEPT_NUMBER").Value = CInt(Val(CStr(line.DEPT_NUMBER)))
                .Fields("DISCOUNT_RATE").Value = line.ADD_DISC_RATE
                ' Inclusive lines have equal nets before and after discount, so 0 is sent; other
                ' lines send the difference, e.g. 30 - 25.5 = 4.5.
                .Fields("DISCOUNT_AMOUNT").Value = If(line.TLTotIncluOfTax <> 0, 0, Math.Round(line.NetBeforeDiscount - line.NetAfterDiscount, 2))
                .Fields("UNIT_OF_SALE").Value = line.UNIT_OF_SALE
                ' The flag follows only from whether the line has a stock code, not from the
                ' line's SERVICE_FLAG field.
                .Fields("SERVICE_FLAG").Value = If(line.STOCK_CODE = "", 1, 0)
                .Fields("COMMENT_1").Value = line.COMMENT_1
                .Fields("COMMENT_2").Value = line.COMMENT_2
                .Fields("JOB_REFERENCE").Value = line.JOB_REFERENCE
                .Fields("EXT_ORDER_REF").Value = line.EXT_ORDER_REF
                .Fields("EXT_ORDER_LINE_REF").Value = line.EXT_ORDER_LINE_REF
                .Fields("LINE_INFORMATION").Value = line.LineInformation
                ' DUE_DATE starts as Nothing, so the field is written only when a valid line due
                ' date was mapped.
                If IsDate(line.DUE_DATE) Then .Fields("DUE_DATE").Value = CDate(line.DUE_DATE)
                If Not IsNothing(line.TLDonFund) Then .Fields("FUND_ID").Value = CInt(Val(CStr(line.TLDonFund)))
            End With
            ' Job costing runs on each item after its fields are filled.
            AssignJobCosting(Nothing, Nothing, oItem, line.Project, line.CostCode, line.RowNumber)
        Next

        LastErrorPosition2 = "WelneNexaction " & postName & " Update"
        ' On failure nothing in transStatus or the header is changed.
        If Not oPost.Update Then
            ErrorMessage = h.GNTransactionTypeString & " posting failed. Sage 50 Data Object Error:" & acc.oSDO.LastError.Text
            Return False
        End If
        transStatus.PostedAs = postName
        ' The number is read back only after Update; it becomes TransactionRef, which PostToLedger
        ' and the payment error message use later.
        transStatus.DocumentNumber = CLng(oPost.Header(numberField).Value)
        h.TransactionRef = CStr(transStatus.DocumentNumber)
        Return True
    End Function

    ''' <summary>
    ''' Invoice or credit to the account's ledger (TYPE 1 SI, 2 SC, 6 PI, 7 PC): one split per line,
    ''' then carriage and the net value discount as splits of their own.
    ''' </summary>
    Private Function PostToLedger(TYPE As Integer, ByRef transStatus As zSage50TransactionStaus, ByRef ErrorMessage As String) As Boolean
        Dim h As Sage50ImportTransHeader = ImportTransHeader
        LastErrorPosition2 = "WelneNexaction ledger header"
        Dim oPost As Object = acc.oWS.CreateObject("TransactionPost")
        oPost.Header("TYPE").Value = TYPE
        oPost.Header("ACCOUNT_REF").Value = h.THAccountCode
        oPost.Header("DATE").Value = h.THTransDate
        oPost.Header("POSTED_DATE").Value = h.THTransDate
        oPost.Header("DATE_DUE").Value = h.THDueDate
        ' A receipt is matched to this invoice by INV_REF (THCustRef, else the invoice number) or by ORDER_NUMBER.
        oPost.Header("INV_REF").Value = If(h.THCustRef <> "", h.THCustRef, h.TransactionRef)
        oPost.Header("ORDER_NUMBER").Value = h.THOrderNo
        oPost.Header("DETAILS").Value = getTransLinesFirstDescription()
        setCurrency(oPost)

        ' The first line's nominal code, which the net value discount split posts to.
        Dim firstNominal As String = ""
        For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines
            Dim line As transLinesObj = kvp.Value
            If firstNominal = "" Then firstNominal = line.NOMINAL_CODE
            Dim oItem As Object = addSplit(oPost, TYPE, line.NOMINAL_CODE, line.TAX_CODE, line.DEPT_NUMBER, line.NetAfterDiscount, line.TAX_AMOUNT, line.DESCRIPTION)
            AssignJobCosting(Nothing, Nothing, oItem, line.Project, line.CostCode, line.RowNumber)
        Next
        If h.THCarrNet <> 0 Then addSplit(oPost, TYPE, h.THCarrNomCode, h.THCarrTaxCode, h.THCarrDepartment, h.THCarrNet, h.THCarrTax, "Carriage")
        ' The net value discount is posted negative with its tax derived from the fractional rate,
        ' e.g. discount 10 at 0.2 gives net -10 and tax -2.
        If h.THNetDiscount <> 0 Then addSplit(oPost, TYPE, firstNominal, h.THNetDiscount_TaxCode, 0, -h.THNetDiscount, -h.THNetDiscount * h.THNetDiscount_TaxRate, h.THNetDiscDesc)

        LastErrorPosition2 = "WelneNexaction ledger Update"
        If Not oPost.Update Then
            ErrorMessage = "Ledger posting failed. Sage 50 Data Object Error:" & acc.oSDO.LastError.Text
            ' PostedAs is set only when PostDocument already ran in this call, i.e. sales invoices
            ' or credits with the ledger switch on.
            If transStatus.PostedAs <> "" Then ErrorMessage = h.GNTransactionTypeString & h.TransactionRef & " was posted but not to the ledger. " & ErrorMessage
            Return False
        End If
        transStatus.LedgerUpdated = True
        transStatus.FirstSplit = CLng(oPost.Header("FIRST_SPLIT").Value)
        ' Purchase postings have no document number, so the first split number becomes the
        ' reference.
        If h.TransactionRef = "" Then h.TransactionRef = CStr(transStatus.FirstSplit)
        Return True
    End Function

    ''' <summary>
    ''' Receipt (SR, TYPE 3) or payment on account (SA 4, PA 9) of THPayAmt into bank THPayNom. A
    ''' receipt is then allocated to the invoice THCustRef or THOrderNo names, when there is one.
    ''' </summary>
    Private Function PostPayment(payType As String, ByRef transStatus As zSage50TransactionStaus, ByRef ErrorMessage As String) As Boolean
        Dim h As Sage50ImportTransHeader = ImportTransHeader
        ' Any payType other than "SR" or "SA" posts as TYPE 9.
        Dim TYPE As Integer = If(payType = "SR", 3, If(payType = "SA", 4, 9))
        LastErrorPosition2 = "WelneNexaction payment " & payType
        Dim oPost As Object = acc.oWS.CreateObject("TransactionPost")
        oPost.Header("TYPE").Value = TYPE
        oPost.Header("ACCOUNT_REF").Value = h.THAccountCode
        oPost.Header("BANK_CODE").Value = h.THPayNom
        oPost.Header("DATE").Value = h.THTransDate
        oPost.Header("POSTED_DATE").Value = h.THTransDate
        oPost.Header("INV_REF").Value = h.THPayRef
        oPost.Header("DETAILS").Value = If(h.THCustRef <> "", h.THCustRef, h.THOrderNo)
        setCurrency(oPost)
        ' The whole amount goes in one split to the bank nominal, with zero tax and the header's
        ' details reused.
        addSplit(oPost, TYPE, h.THPayNom, 9, 0, h.THPayAmt, 0, oPost.Header("DETAILS").Value)  ' T9: outside the scope of VAT

        If Not oPost.Update Then
            ErrorMessage = payType & " posting failed. Sage 50 Data Object Error:" & acc.oSDO.LastError.Text
            Return False
        End If
        transStatus.PaymentPosted = True
        ' A first split already set by a ledger posting is kept, so a trailing payment does not
        ' replace the invoice's split number.
        If transStatus.FirstSplit = 0 Then transStatus.FirstSplit = CLng(oPost.Header("FIRST_SPLIT").Value)
        ' For example, payType "SR" with first split 57 gives "SR57", which ImportTransaction
        ' appends as the Payment ref.
        h.THPayRecieptNumber = payType & oPost.Header("FIRST_SPLIT").Value
        ' An unmatched receipt stays on the account; AllocatePayment notes why.
        If payType = "SR" And (h.THCustRef <> "" Or h.THOrderNo <> "") Then
            Dim allocError As String = ""
            ' Allocated is True only when AllocatePayment succeeds and reports no error; a failed
            ' allocation still leaves the function returning True.
            transStatus.Allocated = AllocatePayment(oPost, allocError) And allocError = ""
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds a split: net and tax in the transaction's currency, and in base currency at its rate.
    ''' </summary>
    Private Function addSplit(oPost As Object, TYPE As Integer, NominalCode As String, TaxCode As Object, Department As Object, Net As Double, Tax As Double, Details As String) As Object
        Dim h As Sage50ImportTransHeader = ImportTransHeader
        ' The item is returned so callers can attach job costing to it.
        Dim oItem As Object = oPost.Items.Add
        oItem.Fields("TYPE").Value = TYPE
        oItem.Fields("NOMINAL_CODE").Value = NominalCode
        oItem.Fields("TAX_CODE").Value = CInt(Val(CStr(TaxCode)))
        oItem.Fields("DEPT_NUMBER").Value = CInt(Val(CStr(Department)))
        oItem.Fields("DATE").Value = h.THTransDate
        oItem.Fields("DETAILS").Value = Details
        ' Foreign amounts are recorded first and then converted to base, e.g. net 120 at rate 1.2
        ' records 120 foreign and 100 base; a zero rate skips conversion.
        If h.THCurrancy > 1 And h.THExchangeRate <> 0 Then
            oItem.Fields("FOREIGN_NET_AMOUNT").Value = Math.Round(Net, 2)
            oItem.Fields("FOREIGN_TAX_AMOUNT").Value = Math.Round(Tax, 2)
            Net = Net / h.THExchangeRate
            Tax = Tax / h.THExchangeRate
        End If
        oItem.Fields("NET_AMOUNT").Value = Math.Round(Net, 2)
        oItem.Fields("TAX_AMOUNT").Value = Math.Round(Tax, 2)
        Return oItem
    End Function

    ''' <summary>
    ''' Applies the same currency rule as PostDocument's header to TransactionPost objects.
    ''' </summary>
    Private Sub setCurrency(oPost As Object)
        If ImportTransHeader.THCurrancy > 1 Then
            oPost.Header("CURRENCY").Value = CInt(ImportTransHeader.THCurrancy - 1) ' in range 0 to 179
            oPost.Header("FOREIGN_RATE").Value = ImportTransHeader.THExchangeRate
        End If
    End Sub
End Class
