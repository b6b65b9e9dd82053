' Imports one transaction from XML into a Sage 50 ledger through the WelneNexaction posting
' routine, and can write a confirmation text file afterwards. ImportTransaction first reads the
' switch settings and maps the header. It then passes each XML line to importLine, which fills a
' transLinesObj from mapped tags, stock, header and account defaults, and hands it to
' Import_LineLogic. Import_LineLogic works out the tax code, net, discount, tax and base-currency
' amounts. All of these share ImportTransHeader, the transLines dictionary and the Status object,
' and posting happens only when Status records no errors.
Imports System.IO
Imports Sage200onlineLib
Imports System.Xml

Partial Public Class transactionObj50Class : Inherits asage50BaseObjClass
    ''' <summary>
    ''' Entity name kept from the constructor, alongside the copy passed to the base class.
    ''' </summary>
    Private theEntityName_ As String = ""
    ''' <summary>
    ''' Header values mapped by doHeaderMapping. importLine and Import_LineLogic read account
    ''' defaults from it and write transaction-wide flags and the net-discount tax code and rate
    ''' back to it.
    ''' </summary>
    Public ImportTransHeader As New Sage50ImportTransHeader
    ''' <summary>
    ''' Processed lines keyed by the 1-based LineCount that importLine assigns. Dictionary.Add
    ''' throws on a key already present, so each LineCount added must be new here.
    ''' </summary>
    Public transLines As New Dictionary(Of Long, transLinesObj)
    Public PIA_PostAdjustmentObj As Sage50ImportTransPIA_PostAdjustment

    ''' <summary>
    ''' Behaviour switches, all False until initialiseSwitches loads them from the mappings.
    ''' </summary>
    Public SW_ReadStockDescriptionFromSheet As Boolean = False
    Public SW_AllowZeroSalesPrices As Boolean = False
    Public SW_AllocateStock As Boolean = False
    Public SW_UseSystemExhangeRate As Boolean = False
    Public SW_OrderDeliverOrReceive As Boolean = False
    Public SW_UpdateLedgerOnInvoices As Boolean = False
    Public SW_PostDiscount_STD_TlUnitPrice As Boolean = False
    Public SW_LongDescWordWrapToComment12 As Boolean = False
    Public SW_UseS3forLongDescElseS1 As Boolean = False

    ''' <summary>
    ''' Passes the entity name and mapping prefix to asage50BaseObjClass, which provides the
    ''' mappings, Status, xmlObj and acc members used below.
    ''' </summary>
    Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.new(theEntityName, mappingPrefix)
        Me.theEntityName_ = theEntityName
    End Sub

    ''' <summary>
    ''' Runs at the start of every ImportTransaction, so switch changes in the mappings take effect
    ''' on the next transaction. The switch keys are looked up exactly as spelled, including
    ''' "Exhange".
    ''' </summary>
    Sub initialiseSwitches()
        SW_ReadStockDescriptionFromSheet = mappings.getSwitchValue("TLReadStockDescriptionFromXML")
        SW_AllowZeroSalesPrices = mappings.getSwitchValue("TLAllowZeroSalesPrices")
        SW_UseSystemExhangeRate = mappings.getSwitchValue("UseSystemExhangeRate")
        SW_AllocateStock = mappings.getSwitchValue("TLAllocateStock")
        SW_OrderDeliverOrReceive = mappings.getSwitchValue("OrderDeliverOrReceive")
        SW_UpdateLedgerOnInvoices = mappings.getSwitchValue("UpdateLedgerOnInvoices")
        SW_PostDiscount_STD_TlUnitPrice = mappings.getSwitchValue("PostDiscount_STD_TLUnitPrice")
        SW_LongDescWordWrapToComment12 = mappings.getSwitchValue("LongDescWordWrapToComment12")
        SW_UseS3forLongDescElseS1 = mappings.getSwitchValue("UseS3forLongDescElseS1")
    End Sub

    ''' <summary>
    ''' Returns True only when the transaction was posted. A failed header mapping, any logged
    ''' error, a posting failure or an exception all return False, and the XML line collection is
    ''' reset on every exit through the Finally block.
    ''' </summary>
    Function ImportTransaction(ByVal myXmlTextReader As System.Xml.XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean
        Try
            LastErrorPosition = EntityName + " : ImportXMLRecord : Initialisation of XML file read"

            Dim ErrorMessage As String = ""
            Dim ModuleOrEntityName As String = ""

            initialiseSwitches()

            ' Clears the conversion-error stop flag and opens a new transaction in Status before
            ' any field is read, so errors from this transaction's header and lines are counted
            ' together.
            Status.StopImportDueToConversionError = False
            Status.StartTransaction()

            '********************************************************************************************************
            '* process transaction lines
            '*

            If doHeaderMapping() = False Then
                ' Jumps to the end label with the result still at its Boolean default of False;
                ' the Finally block still resets the lines.
                GoTo Err
            End If

            Status.setTagsNotRead("Transaction Header", GetNotReadInTag())

            Dim LineCount As Long = 0
            ' LineCount is passed ByRef, and importLine increments it once per line. After the
            ' loop it holds the number of lines processed, which is also the last key used in
            ' transLines.
            For Each line As KeyValuePair(Of Integer, transactionLinesObjClass) In xmlObj.transactionLinesObj.transactionLines
                importLine(Status, line.Value, LineCount)
            Next

            ' Clears the line counter that importLine set, marking the end of line processing
            ' before the closing checks and logs.
            Status.LineCountIfProcessingLines = 0
            Dim errorLogLine As String = checkForErrorsAndWarnings()
            If errorLogLine <> "" Then
                Status.LogToTransactionLog(errorLogLine, False)
            End If

            '********************************************************************************************************
            '* Final validation and save
            '*
            LastErrorPosition = EntityName + " : ImportXMLRecord : Final Validation and Save"

            Status.LastFieldNameProcessed = ""

            LastErrorPosition2 = "WelneNexaction Post transaction"

            Dim TransactionRef As String = ""
            ' Posting is attempted only when no error was logged during header or line processing.
            ' Otherwise the function falls through to return False without posting.
            If Status.ErrorCount = 0 Then
                Dim sag50TransStatus As New zSage50TransactionStaus
                If WelneNexaction(sag50TransStatus, ErrorMessage, False) Then
                    LastErrorPosition2 = "WelneNexaction stage 1020"

                    ' The reference is the type string followed by the transaction ref, so type
                    ' "X" and ref "42" give "X42", with " Payment ref:" and the receipt number
                    ' appended when one exists.
                    TransactionRef = ImportTransHeader.GNTransactionTypeString + ImportTransHeader.TransactionRef
                    If ImportTransHeader.THPayRecieptNumber <> "" Then
                        TransactionRef = TransactionRef + " Payment ref:" + ImportTransHeader.THPayRecieptNumber
                    End If

                    Status.setTransactionInfo("PostedRef:" + TransactionRef + " Account:" + Status.LastAccountCode)

                    Status.LogAndRecordActivityMessage("Processed Transaction " + TransactionRef + " for Acc=" + ImportTransHeader.THAccountCode + " " + CStr(LineCount) + " Lines")

                    WriteConformationIfNeedBe(TransactionRef, ImportTransHeader)

                    xmlObj.transactionLinesObj.reset()

                    ImportTransaction = True
                    ' Leaves the Try block past the final False assignment so the True result
                    ' stands; the Finally block still runs.
                    GoTo Err
                Else
                    Status.LogAndRecordErrorMessage(ErrorMessage)

                    xmlObj.transactionLinesObj.reset()
                    Status.LogAndRecordActivityMessage("Failed " + EntityName + " " + ImportTransHeader.THAccountCode + " error " + ErrorMessage)
                    Status.TransactionHasErrorsSoLog()
                    ImportTransaction = False
                End If
            End If

            ' Reached when Status has errors or posting failed.
            ImportTransaction = False
        Catch ex As Exception
            ' Builds the message from the legacy Err object and the last field name Status
            ' recorded, so the log shows which field was being processed when the exception
            ' occurred.
            Dim ErrorMessage As String = "Error in " + Status.LastFieldNameProcessed + " ErrorMessage: " + Err.Description
            Status.LogAndRecordErrorMessage(ErrorMessage)
        Finally
            xmlObj.transactionLinesObj.reset()
        End Try
Err:
    End Function

    ''' <summary>
    ''' Runs only after a successful post. It writes a text file named after the transaction
    ''' reference when the ImportedConformation setting is on.
    ''' </summary>
    Function WriteConformationIfNeedBe(TransactionRef As String, header As Sage50ImportTransHeader) As Boolean
        '********************************************************************************************************
        '* Once record has posted and ReturnCode.OK it is posted. If conformation terms then update the audit XML
        '*
        If SystemSettings.GeneralSetting.ImportedConformation Then
            ' The first line holds pipe-delimited values with a trailing pipe, the second names
            ' those fields in the same order, and a note follows. The date uses the "yyyy MMM dd"
            ' format.
            Dim Data As String = header.THAccountCode + "|" + header.TransactionRef + "|" + header.THCustRef _
                              + "|" + header.THOrderNo + "|" _
                              + Format(header.THTransDate, "yyyy MMM dd") + "|" _
                              + vbCrLf _
                              + "THAccountCode|TransactionRef|THCustRef|THOrderNo|THTransDate|" _
                              + vbCrLf _
                              + vbCrLf + "Please code to expect items to be appended to the first line in future."
            ' Colons are replaced because the reference can contain " Payment ref:", and a colon
            ' is not allowed in a Windows file name.
            Tools.file.WriteTextToFile(SystemSettings.Paths.ImportedConformation + String.Format("\{0}.txt", TransactionRef.Replace(":", "_")), Data, -1, -1)
        End If
    End Function

    '********************************************************************************************************
    '* process transaction lines unique to position based import
    '*
    Public Function importLine(ByRef Status As StatusClass, ByRef line As transactionLinesObjClass, ByRef LineCount As Long) As Boolean
        ' Increments the caller's counter through ByRef, so the value used for RowNumber, messages
        ' and the transLines key is the 1-based position of this line.
        LineCount = LineCount + 1
        Status.LineCountIfProcessingLines = LineCount

        LastErrorPosition = EntityName + " : ImportXMLRecord : Initialisation of XML file read"
        Status.SetDefaultValuesWhenWrittingFields = True

        Dim mTransLine As New transLinesObj
        Dim NetBeforeDiscount As Long = 0

        Dim set_TLTaxCodeSet As Boolean = False
        Dim set_TLTaxAmendSet As Boolean = False
        Dim TaxAmountSet As Boolean = False
        Dim TLqtyRecordMapped As Boolean = False

        Dim result As String = ""
        '*************************************************
        '* populate struct for each line to be written *
        '*************************************************
        With mTransLine
            ' A product line is validated against stock. On success its cost, free quantity, sales
            ' nominal, default tax code, unit of sale and standard price are copied from
            ' acc.stock.rec for use by the later defaulting steps.
            If line.DoesFieldValueNeedUpdating("TLProduct", Status) Then

                mTransLine.RowNumber = LineCount

                .STOCK_CODE = line.GetLastValue

                If acc.stock.validate(.STOCK_CODE, result, ImportTransHeader.THAccountCode, ImportTransHeader.Flg_GetIsCustomer) Then
                    ' fill in stock values for product that have been set
                    With acc.stock.rec
                        mTransLine.SktCost = .AvgCost
                        mTransLine.StkQtyFree = .QtyFree
                        mTransLine.StkQtyINStock = .QtyFree
                        mTransLine.Stkgl = .glSales
                        mTransLine.stTaxCode = .DefaultTaxCode
                        mTransLine.UNIT_OF_SALE = .UnitOfSale
                        mTransLine.SktSTDSalePrice = .SalesPrice
                    End With
                    ' Marks the whole header as containing stock once any line has a valid
                    ' product.
                    ImportTransHeader.Flg_TransactionHasStock = True
                Else
                    Status.LogAndRecordErrorMessage("'" + .STOCK_CODE + "' product is INVALID in line " + CStr(LineCount))
                End If
            End If

            '***************************************************
            '* Stock description
            '*
            If line.DoesFieldValueNeedUpdating("TLDesc", Status) = True Then
                ' Without a product the XML description is used. With a product, the XML text is
                ' used only when SW_ReadStockDescriptionFromSheet is on; otherwise the stock
                ' record's description is used.
                If .STOCK_CODE = "" Then
                    .DESCRIPTION = line.GetLastValue()
                Else
                    ' Checks that acc.stock.rec describes this line's product before copying from
                    ' it.
                    If .STOCK_CODE = acc.stock.rec.stkCode Then
                        If SW_ReadStockDescriptionFromSheet Then
                            .DESCRIPTION = line.GetLastValue()
                        Else
                            .DESCRIPTION = acc.stock.rec.Desc
                        End If
                    End If
                End If
            Else
                ' With no TLDesc tag, a product line takes the stock description and a non-product
                ' line gets an empty one.
                If .STOCK_CODE = "" Then
                    .DESCRIPTION = ""
                Else
                    If .STOCK_CODE = acc.stock.rec.stkCode Then
                        .DESCRIPTION = acc.stock.rec.Desc
                    End If
                End If
            End If

            ' A line project must validate against jobs. When the tag is absent, the header
            ' project is used if one was mapped.
            If line.DoesFieldValueNeedUpdating("TLProject", Status) Then
                .Project = line.GetLastValue()
                If acc.job.validate(.Project, result) = False Then
                    Status.LogAndRecordErrorMessage(result + " in line " + CStr(LineCount))
                End If
            Else
                If ImportTransHeader.THProject <> "" Then
                    .Project = ImportTransHeader.THProject
                End If
            End If

            '***************************************************
            '* adjust the cost code maybe at transaction level *
            '***************************************************
            If line.DoesFieldValueNeedUpdating("TLCostCode", Status) Then
                ' The cost code follows the same rule as the project: a line value is validated,
                ' otherwise the header cost code applies.
                .CostCode = line.GetLastValue()
                If acc.job.costCodes.validate(.CostCode, result) = False Then
                    Status.LogAndRecordErrorMessage(result + " in line " + CStr(LineCount))
                End If
            Else
                If ImportTransHeader.THCostCode <> "" Then
                    .CostCode = ImportTransHeader.THCostCode
                End If
            End If

            '*************************************************************
            '* adjust nominal code level or the account might have one *
            '*************************************************************
            If line.DoesFieldValueNeedUpdating("TLNomCode", Status) = True Then
                ' An explicit nominal code is checked by looking up its name, and "#INVALID" marks
                ' a code with no account.
                .NOMINAL_CODE = line.GetLastValue()

                ' validate account
                Dim AccountName As String = acc.gl.GetName(.NOMINAL_CODE)
                If AccountName = "#INVALID" Then
                    Status.LogAndRecordErrorMessage("TLNomCode:" + result + " in line " + CStr(LineCount))
                End If
            Else
                '****************************
                '* account code is overiding default
                '*
                If ImportTransHeader.AccUse_DefaultNominalCode = True Then
                    ' Without a line nominal, the order is: the account's default when the header
                    ' asks for it, then for customers the product's sales nominal or the default
                    ' sales control account, then for suppliers the product's purchase nominal or
                    ' the account default.
                    .NOMINAL_CODE = ImportTransHeader.AccDefaultNominalCode
                Else
                    '****************************
                    '* get a default value from various sources
                    '*
                    If ImportTransHeader.Flg_GetIsCustomer = True Then
                        If .STOCK_CODE = "" Then
                            .NOMINAL_CODE = acc.gl.GetControlAccount(SageLine50gl.controlAccountTypes.sdoNtDefaultSales)
                        Else
                            If acc.stock.rec.glSales <> "" Then
                                .NOMINAL_CODE = acc.stock.rec.glSales
                            Else
                                .NOMINAL_CODE = acc.gl.GetControlAccount(SageLine50gl.controlAccountTypes.sdoNtDefaultSales)
                            End If
                        End If
                    Else
                        ' Supplier lines without a product take the supplier's default nominal
                        ' code, as product lines without a purchase nominal code do.
                        If .STOCK_CODE = "" Then
                            .NOMINAL_CODE = ImportTransHeader.AccDefaultNominalCode
                        Else
                            If acc.stock.rec.glPurchase <> "" Then
                                .NOMINAL_CODE = acc.stock.rec.glPurchase
                            Else
                                .NOMINAL_CODE = ImportTransHeader.AccDefaultNominalCode
                            End If
                        End If
                    End If
                End If
            End If

            '***************************************************
            '* Quantity of items
            '*
            If line.DoesFieldValueNeedUpdating("TLQty", Status) Then
                ' Records that TLQty was mapped; Import_LineLogic uses this to raise a zero
                ' quantity to 1 when a price is present.
                .QTY_ORDER = line.GetLastValue()
                TLqtyRecordMapped = True
            End If

            '***************************************************
            '* using the tax-inclusive version of the field
            '*
            Dim TLUnitPriceMapped As Boolean = False
            ' A negative unit price is an error unless the header allows negative values, in which
            ' case the line is flagged as negative instead.
            If line.DoesFieldValueNeedUpdating("TLUnitPrice", Status) Then
                .UNIT_PRICE = line.GetLastValue()
                TLUnitPriceMapped = True

                Dim ThrowErrorForNegativeValue As Boolean = True
                If ImportTransHeader.Flg_allowNegativeValues = True Then
                    ThrowErrorForNegativeValue = False
                    If .UNIT_PRICE < 0.0 Then
                        .MakeNegativeLine = True
                    End If
                End If

                If ThrowErrorForNegativeValue = True Then
                    If .UNIT_PRICE < 0.0 Then
                        Status.LogAndRecordErrorMessage("Unit Price value cannot be negative in line " + CStr(LineCount))
                    End If
                End If
            End If

            If line.DoesFieldValueNeedUpdating("TLTotIncluOfTax", Status) Then
                ' The tax-inclusive total obeys the same negative-value rule as the unit price.
                .TLTotIncluOfTax = line.GetLastValue()

                Dim ThrowErrorForNegativeValue As Boolean = True
                If ImportTransHeader.Flg_allowNegativeValues = True Then
                    ThrowErrorForNegativeValue = False
                    If .TLTotIncluOfTax < 0.0 Then
                        .MakeNegativeLine = True
                    End If
                End If

                If ThrowErrorForNegativeValue = True Then
                    If .TLTotIncluOfTax < 0.0 Then
                        Status.LogAndRecordErrorMessage("Inclusive Of Tax value cannot be negative in line " + CStr(LineCount))
                    End If
                End If

                '*************************
                '* If discount is being expressed as a line quantity then set quantity mapped flag to true
                '* so for discounted lines the system can alter this to zero
                '*
                If .TLTotIncluOfTax <> 0.0 Then
                    ' A non-zero inclusive total with no quantity is treated as one unit.
                    ' Import_LineLogic divides this total by QTY_ORDER to get unit prices.
                    If .QTY_ORDER = 0.0 Then
                        .QTY_ORDER = 1.0
                    End If
                End If

            End If


            ' Product lines with no inclusive total take the stock record's TLUnitPrice unless
            ' TLUnitPrice was mapped. A resulting zero price is an error unless
            ' SW_AllowZeroSalesPrices is on.
            If .STOCK_CODE <> "" Then
                If .TLTotIncluOfTax = 0.0 Then
                    If TLUnitPriceMapped = False Then    ' if the unit price has been mapped, don't override it
                        .UNIT_PRICE = acc.stock.rec.TLUnitPrice
                    End If

                    If SW_AllowZeroSalesPrices = False Then
                        If .UNIT_PRICE = 0.0 Then
                            If SW_AllowZeroSalesPrices = False Then
                                Status.LogAndRecordErrorMessage("Sales price for product in line " + CStr(LineCount) + " is zero.")
                            End If
                        End If
                    End If
                End If
            End If

            '*************************
            '* If discount is being expressed as a line quantity then set quantity mapped flag to true
            '* so for discounted lines the system can alter this to zero
            '*
            If .UNIT_PRICE <> 0.0 Then
                ' Any line with a price but no quantity becomes one unit, so a line with price
                ' 9.99 and no TLQty gets quantity 1 and net 9.99.
                If .QTY_ORDER = 0.0 Then
                    .QTY_ORDER = 1.0
                End If
            End If



            '***********************************************************************
            '* set department number
            '*
            If line.DoesFieldValueNeedUpdating("TLDepartment", Status) Then
                ' The department comes from the tag, else the product's default department, else
                ' the account's department.
                .DEPT_NUMBER = line.GetLastValue
            Else
                If .STOCK_CODE <> "" Then
                    .DEPT_NUMBER = acc.stock.rec.DefaultDepartment
                Else
                    .DEPT_NUMBER = ImportTransHeader.AccDepartment
                End If
            End If

            If line.DoesFieldValueNeedUpdating("TLDueDate", Status) = True Then
                .DUE_DATE = line.GetLastValue()
                ' A due date that fails ValidateDate is logged as an error but kept on the line.
                If ValidateDate("TLDueDate", .DUE_DATE) = False Then
                    Status.LogAndRecordErrorMessage("TLDueDate is invalid in line " + CStr(LineCount))
                End If
            End If

            If line.DoesFieldValueNeedUpdating("TLComment1", Status) Then
                .COMMENT_1 = line.GetLastValue()
            End If

            If line.DoesFieldValueNeedUpdating("TLComment2", Status) Then
                .COMMENT_2 = line.GetLastValue()
            End If

            If line.DoesFieldValueNeedUpdating("TLJobRef", Status) Then
                .JOB_REFERENCE = line.GetLastValue()
            End If

            ' TLTaxManAmount and TLTaxManTotAmount write the same field, so the later tag wins.
            ' TLTaxManAmount is a unit amount: it sets TaxAmountSet, which Import_LineLogic receives
            ' as set_TLTaxAmend and uses to multiply the amount by quantity. TLTaxManTotAmount is
            ' the line's total and clears it.
            If line.DoesFieldValueNeedUpdating("TLTaxManAmount", Status) Then
                .TAX_AMOUNT = line.GetLastValue()
                .TAX_FLAG_manual = True
                TaxAmountSet = True
            End If

            If line.DoesFieldValueNeedUpdating("TLTaxManTotAmount", Status) Then
                .TAX_AMOUNT = line.GetLastValue()
                .TAX_FLAG_manual = True
                TaxAmountSet = False
            End If

            If line.DoesFieldValueNeedUpdating("TLTaxCode", Status) Then
                .TAX_CODE = line.GetLastValue()
                ' A tax code of -99 read from the XML becomes 0 before validation.
                If .TAX_CODE = -99 Then
                    .TAX_CODE = 0
                End If

                ' set_TLTaxCodeSet is raised only for a valid code, so after an invalid code
                ' Import_LineLogic replaces it with the account or product default, although the
                ' error is still logged.
                If acc.vat.validate(CStr(.TAX_CODE), result) = False Then
                    Status.LogAndRecordErrorMessage(result + " in line " + CStr(LineCount))
                Else
                    set_TLTaxCodeSet = True
                End If
            End If

            ' TLDiscValue is a per-unit discount multiplied by the quantity known at this point,
            ' so a value of 2 with quantity 5 gives TLDiscTotValue 10. TLDiscTotValue is read next
            ' and replaces it when both tags are present.
            If line.DoesFieldValueNeedUpdating("TLDiscValue", Status) Then
                '***********************************************************
                '* Set flag in case link discount field is not being mapped
                '* Set in case discount is pre-tax based
                '*
                .TLDiscTotValue = line.GetLastValue() * .QTY_ORDER
                .TLDiscValueSetFlg = True
            End If
            If line.DoesFieldValueNeedUpdating("TLDiscTotValue", Status) Then
                '***********************************************************
                '* Set flag in case link discount field is not being mapped
                '* Set in case discount is pre-tax based
                '*
                .TLDiscTotValue = line.GetLastValue()
                .TLDiscValueSetFlg = True
            End If
            ' Setting TLDiscPercSetFlg together with the value flag makes Import_LineLogic reject
            ' the line.
            If line.DoesFieldValueNeedUpdating("TLDiscPerc", Status) Then
                '***********************************************************
                '* Set flag in case link discount field is not being mapped
                '* Set in case discount is pre-tax based
                '*
                .TLDiscPerc = line.GetLastValue()
                .TLDiscPercSetFlg = True
            End If

            If line.DoesFieldValueNeedUpdating("TLOrdRefTxt", Status) = True Then
                .EXT_ORDER_REF = line.GetLastValue()
            End If
            If line.DoesFieldValueNeedUpdating("TLOrdRefNo", Status) = True Then
                .EXT_ORDER_LINE_REF = line.GetLastValue()
            End If

            If line.DoesFieldValueNeedUpdating("TLLineInfo", Status) = True Then
                .LineInformation = line.GetLastValue()
            End If

            ' The donation fund is read and validated only when the charity module switch is
            ' non-zero.
            If acc.sysSettings.MODSW_CharityEnabled <> 0 Then
                If line.DoesFieldValueNeedUpdating("TLDonFund", Status) = True Then
                    '****************************
                    '* Donation Fund
                    '* Note: To disable having to specify a value but use the default value in import, map the XMl reference to "0"
                    .TLDonFund = line.GetLastValue()

                    If acc.sundry.charityFund.validate(CStr(.TLDonFund), result) = False Then
                        Status.LogAndRecordErrorMessage(result + " in line " + CStr(LineCount))
                    End If
                End If
            End If
        End With

        '***************************************************
        '* code to work on fields that interact with each
        '* other.
        '*
        Import_LineLogic(Status, mTransLine, set_TLTaxCodeSet, TaxAmountSet, False, TLqtyRecordMapped)

        transLines.Add(LineCount, mTransLine)

        LastErrorPosition = EntityName + " : ImportXMLRecord : assigning fields to COM Toolkit section 2 "
        If LineCount = 1 Then
            Status.setTagsNotRead("Nominal Journal Line 1", Me.GetNotReadInTag)
        End If
        Status.setTagsNotRead("Line:" + CStr(LineCount), Me.GetNotReadInTag)
    End Function


    ''' <summary>
    ''' Returns False when discounts conflict with an inclusive total, when both discount forms are
    ''' given, or when a nominal code is required but empty; errors are also logged to Status. It
    ''' changes the line in place and writes flags and the net-discount tax values to
    ''' ImportTransHeader.
    ''' </summary>
    Public Function Import_LineLogic(ByRef Status As StatusClass, line As transLinesObj, set_TLTaxCode As Boolean, set_TLTaxAmend As Boolean, ApplEvalToLine As Boolean, TLqtyMapped As Boolean) As Boolean
        Import_LineLogic = True
        '**************************************************************************
        '* where is the vat rate coming from?
        '*
        If set_TLTaxCode = False Then
            If line.STOCK_CODE = "" Then
                line.TAX_CODE = CStr(ImportTransHeader.AccDefaultTaxCode)
            Else
                If ImportTransHeader.AccUse_DefaultTaxCode Then
                    line.TAX_CODE = CStr(ImportTransHeader.AccDefaultTaxCode)
                Else
                    line.TAX_CODE = CStr(line.stTaxCode)
                End If
            End If
        End If

        ' TAX_RATE is kept as a percentage, for example 20, and is divided by 100 where a fraction
        ' is needed.
        line.TAX_RATE = acc.vat.GetVARRate(line.TAX_CODE)

        '*************************************************
        '* deal with discount being expressed as a percentage
        '*************************************************
        Dim LineNet As Double = 0.0

        '**********************
        '* deal with discount being given with a tax inclusive value instead
        '* of the discount being given as a percantage of the sales price
        '*
        If line.TLTotIncluOfTax <> 0.0 Then

            ' In the inclusive path the tax is taken out of the total: if the call returns 20 for
            ' a total of 120, net is 100, and with quantity 2 both unit prices become 50. Before
            ' and after discount are the same here because no discount is allowed.
            Dim Tax As Double = acc.vat.calculateInclusiveVAT(line.TLTotIncluOfTax, line.TAX_RATE)
            If Tax <> 0.0 Then
                line.TAX_FLAG_manual = True
            End If
            ' Marks the header as using inclusive tax once any line gives an inclusive total.
            ImportTransHeader.Flg_UsesInclusiveTax = True

            Dim NetAfterDiscounts As Double = line.TLTotIncluOfTax - Tax

            ' Net total in form, price * qty - discount
            line.NetAfterDiscount = NetAfterDiscounts

            ' Net total in form, price * qty
            LineNet = NetAfterDiscounts
            line.NetBeforeDiscount = LineNet

            ' this maybe needed to calculate back to a single unit amount
            line.TAX_AMOUNT = Tax
            line.UNIT_PRICE_before_Discount = line.NetBeforeDiscount / line.QTY_ORDER
            line.UNIT_PRICE = line.NetAfterDiscount / line.QTY_ORDER

            If line.TLDiscPercSetFlg = True Or line.TLDiscValueSetFlg = True Then
                Status.LogAndRecordErrorMessage("You have specified Inclusive VAT, using tag TLTotIncluOfTax, and have tried to express discount using TLDiscPerc/TLDiscValue tag.  While using TLTotIncluOfTax Welnenex calculates Net and VAT from the Inclusive figure and discount cannot be expressed." + vbCrLf + vbCrLf + "If you remove TLTotIncluOfTax, WelneNex will calculate figures based on TLUnitPrice-(TLDiscPerc or TLDiscValue) in row.  Otherwise use TLTotIncluOfTax but no discount." + CStr(line.RowNumber))
                Import_LineLogic = False
                Exit Function
            End If
            ' Jumps past the discount calculation, the header net-discount tax values and the
            ' template tax-code cell, straight to the manual-tax handling.
            GoTo SkipPreTaxDiscountsAndSetTax
        End If

        '*******************************************************
        '* where the unit price is specified with a discount amount
        '*******************************************************

        ' Set discount from entered discount amount or percentage.
        Dim discountValue As Double = 0.0

        ' set net from line qty and price
        line.NetAfterDiscount = line.UNIT_PRICE * line.QTY_ORDER
        ' LineNet keeps the gross price times quantity before any discount; it is later converted
        ' to the base-currency net.
        LineNet = line.NetAfterDiscount
        line.NetBeforeDiscount = LineNet

        ' Both discount forms at once are rejected, and the line keeps its undiscounted net.
        If line.TLDiscPercSetFlg And line.TLDiscValueSetFlg Then
            Status.LogAndRecordErrorMessage("Discount cannot be expressed as a percentage And a value on row " + CStr(line.RowNumber))
            Import_LineLogic = False
            Exit Function
        End If

        If line.TLDiscPerc <> 0 Then
            ' use discout %
            discountValue = line.UNIT_PRICE * line.TLDiscPerc / 100.0 * line.QTY_ORDER

            line.TLDiscTotValue = discountValue
            line.ADD_DISC_RATE = line.TLDiscPerc
        Else
            ' use discount value
            discountValue = line.TLDiscTotValue

            ' get percentage
            If line.NetAfterDiscount <> 0 Then
                ' At this point NetAfterDiscount still holds the gross, so a discount of 3 on 30
                ' gives a rate of 10; a zero gross leaves the rate unchanged.
                line.ADD_DISC_RATE = discountValue / line.NetAfterDiscount * 100
            End If
        End If

        ' Applies only when TLQty was mapped, and after the nets above, so it affects the
        ' net-after-discount below but not LineNet.
        If TLqtyMapped = True Then
            If line.UNIT_PRICE <> 0 And line.QTY_ORDER = 0 Then
                line.QTY_ORDER = 1
            End If
        End If

        '***********************************************************************
        '* Set discount amounts in form of Qty * PricePreDiscount + Added Discount Value
        '*
        ' set discount
        line.NetAfterDiscount = (line.UNIT_PRICE * line.QTY_ORDER) - discountValue

        '*****************************************************************
        '* OverallDiscountTaxRate and OverallDiscountTaxCode can be applied only once in a transaction.
        '* There is no point applying more than once. In additon if there are two different tax rate
        '* discounts and a transaction level overall discount, the procedure can only apply one set of
        '* overall discount values.
        '*
        If ((line.TAX_RATE <> 0) And ImportTransHeader.THNetDiscount_TaxRate = 0) Then
            ImportTransHeader.THNetDiscount_TaxCode = line.TAX_CODE
            ImportTransHeader.THNetDiscount_TaxRate = (line.TAX_RATE / 100)
        End If

        ' Writes the tax code to the current template row, skipping the -99 code.
        If line.TAX_CODE <> -99 Then
            templateStructure.RowCurrent_SetCellValueByTagID(36, line.TAX_CODE)
        End If

SkipPreTaxDiscountsAndSetTax:
        '***********************************************************
        '* need to get the values and use any manually set figures
        '*
        If line.TAX_FLAG_manual Then
            If set_TLTaxAmend Then
                '***********************************************************
                '* unit tax amount multiplied by QTY
                '*
                '* Tax amount mapped from input xml is a unit amount.  it need to be multiplied by QTY to make total value
                '*
                line.TAX_AMOUNT = line.TAX_AMOUNT * line.QTY_ORDER
            Else
                '*************************************
                '* total amount mapped from input xml
                '*
            End If
        Else
            '**************************************************
            '* need to calculate if not given an overriding value
            '*****************************************************
            Dim TaxRate As Double = 0.0

            ' Otherwise tax is the rate as a fraction times the discounted net, so 20% on 28.5
            ' gives 5.7, and the result is written to the current template row.
            TaxRate = acc.vat.GetVARRate(line.TAX_CODE)
            If TaxRate <> 0 Then TaxRate = TaxRate / 100.0
            line.TAX_AMOUNT = TaxRate * line.NetAfterDiscount

            templateStructure.RowCurrent_SetCellValueByTagID(37, line.TAX_AMOUNT)
        End If

        '***********************************************************************************************
        '* Added Jan 2016.  Set base level product values that are defined in a foreign currency
        '*
        If ImportTransHeader.THCurrancy = 0 Then
            line.BaseNetBeforeDiscount = LineNet

        Else
            line.BaseNetBeforeDiscount = LineNet / ImportTransHeader.THExchangeRate

            '**************************************************************************
            '* Added Aug 2016. Also line.TLDiscTotValued incase foreign values are being used.
            '*
            line.TLDiscTotValue = line.TLDiscTotValue / ImportTransHeader.THExchangeRate
        End If

        ' A nominal code is required only when the header has an account code.
        If ImportTransHeader.Flg_NoAccountCode = False Then
            If line.NOMINAL_CODE = "" Then
                Status.LogAndRecordErrorMessage("Nominal code must be set in row " + CStr(line.RowNumber))
                Import_LineLogic = False
            Else

            End If
        Else

        End If
    End Function
End Class
