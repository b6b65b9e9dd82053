' Maps the header fields of one import row onto ImportTransHeader, checking each value against the
' Sage account, job, currency, tax, department and nominal lists held in acc. Each field is read
' the same way: DoesFieldValueNeedUpdating decides whether the sheet supplies a value, then
' GetLastValue fetches it. A field with no sheet value keeps what ImportTransHeader already holds
' or gets an account default. The customer or supplier lookup must come first, because the
' currency fallback, carriage nominal and carriage department all use the Acc values it copies.
' Only the type and account checks make it return False; other problems go to status, and some of
' them also end the mapping early.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Chilkat

Partial Public Class transactionObj50Class
    Inherits asage50BaseObjClass

    ''' <summary>
    ''' Returns False only when the transaction type is invalid or the account code is not found.
    ''' Later failures are recorded through status, so callers must check status as well as the
    ''' result.
    ''' </summary>
    Function doHeaderMapping() As Boolean
        Dim OK As Boolean = True
        Dim errorstr As String = ""

        ' Dotted members inside this block refer to ImportTransHeader; inside the nested account
        ' blocks the header is named in full because the dot refers to the account record there.
        With ImportTransHeader



            'DO HEADER ITEMS
            'SETTING FIELD MAPPINGS
            If DoesFieldValueNeedUpdating("THTransType", status, True) Then
                ' GetLastValue takes no field name, so it must follow the
                ' DoesFieldValueNeedUpdating call for the same field.
                .THTransactionType = GetLastValue(False)
            End If
            ' The type is checked whether or not the sheet supplied it, so a value already on the
            ' header must also pass before any account lookup.
            If Not .GetIsValidType() Then
                status.LogAndRecordErrorMessage("THTransType:Is an Invalid type '" & .THTransactionType & "'", "")
                OK = False
                Return OK
            End If

            If DoesFieldValueNeedUpdating("THAccCode", status, True) Then
                .THAccountCode = GetLastValue(False)
            End If
            ' Sales-side transactions are looked up in the customer ledger and all others in the
            ' supplier ledger; both branches copy the same set of defaults onto the header.
            If .GetIsSalesSide() Then
                If acc.customer.GetRecord(.THAccountCode, True) Then
                    With acc.customer.rec
                        ImportTransHeader.AccDefaultTaxCode = .DefaultTaxCode
                        ImportTransHeader.AccUse_DefaultTaxCode = .Use_DefaultTaxCodeForSale
                        ImportTransHeader.AccDefaultNominalCode = .DefaultNominalCode
                        ImportTransHeader.AccUse_DefaultNominalCode = .Use_DefaultNominalCodeForSale
                        ImportTransHeader.AccDepartment = .Department
                        ImportTransHeader.AccCurrency = .Currency
                        ImportTransHeader.PaymentDaysAdd = .PaymentDueDays
                        ImportTransHeader.AccName = .Name
                        ImportTransHeader.AccPostCodeForDisplay = .Add5
                        ImportTransHeader.AccAccountDiscount = .DiscountPerc
                        ImportTransHeader.AccAdditionalDiscount = .AdditionalDiscount
                        ImportTransHeader.AccSettlementDisc = .SettlementDisc
                        ImportTransHeader.AccSettlementDueDays = .SettlementDueDays
                        ' The EC flag is derived from the account's country code rather than
                        ' stored on the account.
                        ImportTransHeader.AccEcflg = acc.country.GetECflg(.CountryCode)
                    End With
                Else
                    ' Without a valid account none of the later defaults can be filled, so mapping
                    ' stops and returns False.
                    status.LogAndRecordErrorMessage("THAccCode:Cannot find Customer code '" & .THAccountCode & "'", "")
                    OK = False
                    Return OK
                End If
            Else
                If acc.supplier.GetRecord(.THAccountCode, True) Then
                    With acc.supplier.rec
                        ImportTransHeader.AccDefaultTaxCode = .DefaultTaxCode
                        ImportTransHeader.AccUse_DefaultTaxCode = .Use_DefaultTaxCodeForSale
                        ImportTransHeader.AccDefaultNominalCode = .DefaultNominalCode
                        ImportTransHeader.AccUse_DefaultNominalCode = .Use_DefaultNominalCodeForSale
                        ImportTransHeader.AccDepartment = .Department
                        ImportTransHeader.AccCurrency = .Currency
                        ImportTransHeader.PaymentDaysAdd = .PaymentDueDays
                        ImportTransHeader.AccName = .Name
                        ImportTransHeader.AccPostCodeForDisplay = .Add5
                        ImportTransHeader.AccAccountDiscount = .DiscountPerc
                        ImportTransHeader.AccAdditionalDiscount = .AdditionalDiscount
                        ImportTransHeader.AccSettlementDisc = .SettlementDisc
                        ImportTransHeader.AccSettlementDueDays = .SettlementDueDays
                        ImportTransHeader.AccEcflg = acc.country.GetECflg(.CountryCode)
                    End With
                Else
                    status.LogAndRecordErrorMessage("THAccCode:Cannot find supplier code '" & .THAccountCode & "'", "")
                    OK = False
                    Return OK
                End If
            End If

            ' Defaults to today's date; a sheet value replaces it, and CDate throws if that value
            ' cannot be converted to a date.
            .THTransDate = Today
            If DoesFieldValueNeedUpdating("THTransDate", status, False) Then

                .THTransDate = CDate(GetLastValue(False))
                ' A failed date check is only logged; the date stays on the header and mapping
                ' continues.
                If Not ValidateDate("Transaction Date", .THTransDate) Then
                    status.LogAndRecordErrorMessage("THTransDate:" & errorstr, "")
                End If

            End If
            Dim orderDateUpdated As Boolean = False

            If DoesFieldValueNeedUpdating("THDueDate", status, False) Then

                .THDueDate = CDate(GetLastValue(False))
                If Not ValidateDate("Transaction Date", .THDueDate) Then
                    status.LogAndRecordErrorMessage("THDueDate:" & errorstr, "")
                End If

                ' An order whose due date is earlier than today is logged, but the date is still
                ' kept.
                If .GetIsAnOrder() Then
                    If .THDueDate < Today() Then
                        status.LogAndRecordErrorMessage("THDueDate:The Delivery Due Date " & Format(.THDueDate, "dd MMM yyyy") & " is in the past, and will be rejected by Sage 200.  Please check dates", "")
                    End If
                End If
                orderDateUpdated = True
            End If

            If DoesFieldValueNeedUpdating("THProject", status, False) Then
                .THProject = GetLastValue(False)
                ' An unknown project is logged with " in header" appended, but the value stays
                ' set.
                If Not acc.job.validate(.THProject, errorstr) Then
                    status.LogAndRecordErrorMessage(errorstr & " in header ", "")
                End If
            End If

            If DoesFieldValueNeedUpdating("THCostCode", status, False) Then
                .THCostCode = GetLastValue(False)
                ' Same pattern as the project: an invalid cost code is logged and kept.
                If Not acc.job.costCodes.validate(.THCostCode, errorstr) Then
                    status.LogAndRecordErrorMessage(errorstr & " in header ", "")
                End If
            End If

            If DoesFieldValueNeedUpdating("THCurrency", status, False) Then
                .THCurrancy = GetLastValue(False)
                ' An invalid currency ends the mapping here, so no exchange rate, carriage,
                ' discount or payment fields are read for this header.
                If Not acc.currency.validate(.THCurrancy, errorstr) Then
                    status.LogAndRecordErrorMessage(errorstr, "")
                    Return OK
                End If
            End If

            ' Currency fallback runs once per header: with no sheet currency it takes the
            ' account's currency (for example 2 for an account held in currency 2), or 1 when the
            ' no-account flag is set, and THCurrancySet stops a later pass from overwriting it.
            If Not ImportTransHeader.THCurrancySet Then
                If Not ImportTransHeader.Flg_NoAccountCode Then
                    ImportTransHeader.THCurrancy = ImportTransHeader.AccCurrency
                Else
                    ImportTransHeader.THCurrancy = 1
                End If
                ImportTransHeader.THCurrancySet = True
            End If
            ' Must follow the currency read and its fallback, because the system rate is looked up
            ' by THCurrancy.
            If SW_UseSystemExhangeRate Then
                ' The rate comes from Sage for the chosen currency, and any THCurExch column on
                ' the sheet is ignored.
                ImportTransHeader.THExchangeRate = acc.currency.GetExchangeRate(ImportTransHeader.THCurrancy)

            Else
                ' With the system-rate switch off, the rate is taken from the sheet, and the
                ' header keeps its prior rate if the sheet has none.
                If DoesFieldValueNeedUpdating("THCurExch", status, True) Then
                    .THExchangeRate = GetLastValue(False)
                End If
            End If

            ' The zero-rate warning is driven by the account's currency, not THCurrancy, and only
            ' warns; the zero rate stays on the header.
            If ImportTransHeader.AccCurrency > 1 Then
                If ImportTransHeader.THExchangeRate = 0 Then
                    If SW_UseSystemExhangeRate Then
                        status.LogAndRecordErrorMessage("Exchange rate Is zero In Sage.   Please Set exchange rate Or change system setting In [setup] To Get value from Sheet...", "")
                    Else
                        status.LogAndRecordErrorMessage("Exchange rate Is zero In sheet.   Please Set exchange rate On sheet Or change system setting In [setup] To Get value from Sage..", "")
                    End If
                End If
            End If

            ' Carriage is mapped only for customer transactions; for suppliers the carriage fields
            ' are left as they are.
            If ImportTransHeader.Flg_GetIsCustomer Then


                If DoesFieldValueNeedUpdating("THCarrNet", status, False) Then
                    .THCarrNet = GetLastValue(False)
                End If
                ' The carriage nominal, tax, department and tax amount are only worked out when a
                ' non-zero carriage net is present.
                If .THCarrNet <> 0 Then

                    If DoesFieldValueNeedUpdating("THCarrNomCode", status, False) Then
                        .THCarrNomCode = GetLastValue(False)
                        If acc.gl.GetName(.THCarrNomCode) = "#INVALID" Then
                            status.LogAndRecordErrorMessage("THCarrNomCode:" & errorstr & " in Header", "")
                        End If
                    Else
                        ' With no sheet nominal, the account's default nominal is used if the
                        ' account is set to use it; otherwise the default sales control account is
                        ' used.
                        If ImportTransHeader.AccUse_DefaultNominalCode Then
                            .THCarrNomCode = ImportTransHeader.AccDefaultNominalCode
                        Else
                            .THCarrNomCode = acc.gl.GetControlAccount(SageLine50gl.controlAccountTypes.sdoNtDefaultSales)
                        End If
                    End If


                    If DoesFieldValueNeedUpdating("THCarrTaxCode", status, False) Then
                        .THCarrTaxCode = GetLastValue(False)
                    End If
                    ' Applied after the optional sheet read, so a -99 code already on the header
                    ' is also turned into 0 before validation.
                    If .THCarrTaxCode = -99 Then
                        .THCarrTaxCode = 0
                    End If

                    If Not acc.vat.validate(.THCarrTaxCode, errorstr) Then
                        status.LogAndRecordErrorMessage(errorstr & " in THCarrTaxCode ", "")
                    End If

                    If DoesFieldValueNeedUpdating("THCarrDepartment", status, False) Then
                        .THCarrDepartment = GetLastValue(False)
                        If Not acc.sundry.department.validate(CStr(.THCarrDepartment), errorstr) Then
                            status.LogAndRecordErrorMessage(errorstr & " in THCarrDepartment ", "")
                        End If
                    Else
                        ' With no sheet department, carriage is booked to the account's own
                        ' department.
                        .THCarrDepartment = ImportTransHeader.AccDepartment
                    End If


                    If DoesFieldValueNeedUpdating("THCarrTax", status, False) Then
                        .THCarrTax = GetLastValue(False)
                    Else
                        ' With no sheet tax amount, tax is derived from the tax code's percentage
                        ' rate: rate 20 and net 50 give 20 / 100 * 50 = 10, while a zero rate
                        ' gives 0.
                        Dim lvatrate As Double = 0
                        lvatrate = acc.vat.GetVARRate(ImportTransHeader.THCarrTaxCode)
                        If lvatrate <> 0 Then
                            lvatrate = lvatrate / 100
                        End If
                        ImportTransHeader.THCarrTax = lvatrate * ImportTransHeader.THCarrNet
                    End If
                End If
            End If

            ' Discount value and description are copied without any checks.
            If DoesFieldValueNeedUpdating("THNetDiscount", status, False) Then
                .THNetDiscount = GetLastValue(False)
            End If
            If DoesFieldValueNeedUpdating("THNetDiscDesc", status, False) Then
                .THNetDiscDesc = GetLastValue(False)
            End If


            'payments < only import line items.taxrate not allowed for header
            If DoesFieldValueNeedUpdating("THPayAmt", status, False) Then
                .THPayAmt = GetLastValue(True)
                If .THPayAmt <> 0 Then
                    ' A payment on the purchase side is only logged; the amount stays on the
                    ' header and no payment fields are read.
                    If Not .GetIsSalesSide() Then
                        status.LogAndRecordErrorMessage("THPayAmt:Payment Not supported On Purchase Side", "")
                    Else
                        'payment type
                        If DoesFieldValueNeedUpdating("THPayType", status, False) Then
                            .THPayType = GetLastValue(False)
                            ' An SR payment against a sales order or quote ends the mapping.
                            If ImportTransHeader.THPayType = "SR" Then
                                If ImportTransHeader.GNTransactionType = Sage50ImportTransHeader.transType.SOR Or
                                    ImportTransHeader.GNTransactionType = Sage50ImportTransHeader.transType.SQU Then
                                    status.LogAndRecordErrorMessage("'Allocate Payment To Invoice (SR)' cannot be posted against a Sales Order or Quote ", "")
                                    Return OK
                                End If
                            End If
                        Else
                            ' When no payment type is given, SR is assumed only for SR
                            ' transactions; any other type logs that one is required and goes on
                            ' to the type check below.
                            If ImportTransHeader.GNTransactionType = Sage50ImportTransHeader.transType.SR Then
                                ImportTransHeader.THPayType = "SR"
                            Else
                                status.LogAndRecordErrorMessage("THPayType:Must be specified if THPayAmt is", "")
                            End If
                        End If
                        ' Only SR, SA and PA are accepted; any other type is logged, reset to SA,
                        ' and ends the mapping.
                        If ImportTransHeader.THPayType <> "SR" And ImportTransHeader.THPayType <> "SA" And ImportTransHeader.THPayType <> "PA" Then
                            status.LogAndRecordErrorMessage("Invalid payment type '" & ImportTransHeader.THPayType & "' should be PAR, SA or SR", "")
                            ImportTransHeader.THPayType = "SA"
                            Return OK
                        End If
                        If DoesFieldValueNeedUpdating("THPayRef", status, False) Then
                            .THPayRef = GetLastValue(False)
                        End If
                        If DoesFieldValueNeedUpdating("THPayNom", status, False) Then
                            .THPayNom = GetLastValue(False)
                        End If

                        ' The payment nominal must validate as a bank-type account, checked even
                        ' when the sheet gave none; if it fails, the mapping ends.
                        If Not acc.gl.validate(ImportTransHeader.THPayNom, errorstr, SageLine50gl.NominalType.sdoTypeBank) Then
                            status.LogAndRecordErrorMessage("Bank Nominal account is invalid '" & ImportTransHeader.THPayNom & "'", "")
                            Return OK
                        End If

                    End If

                End If

            End If
        End With
        ' Reached with True whenever the type and account checks passed, even if other problems
        ' were logged on the way.
        Return OK
    End Function
    Function checkForErrorsAndWarnings() As String
        Dim str As New StringBuilder

        Return str.ToString
    End Function
End Class
