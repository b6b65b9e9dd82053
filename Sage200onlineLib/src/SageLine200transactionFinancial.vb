' Builds JSON request bodies for sales and purchase invoices and credit notes, sales receipts and
' payments, and sales allocations, then posts them through a shared API client and returns the new
' transaction URN. Each post method fills in default transaction and due dates on the header
' object it is given. It adds an exchange rate only for foreign-currency accounts and appends tax
' and nominal analysis arrays built in separate serialisers. It then records the URN in
' lastURNposted. Allocation first turns two URNs into posted transaction ids with a filtered
' query, then posts one balancing pair of allocation lines. Failures are caught and their text is
' put in DataErrorText and, for the post methods, in the caller's urnOrError.
Imports Newtonsoft.Json

Public Class SageLine200transactionFinancial
    ''' <summary>
    ''' Receives the id from the filtered transaction-view query in convertUrntoID; Newtonsoft maps
    ''' the JSON property by name and ignores the urn that the query also selects.
    ''' </summary>
    Private Class sales_posted_transactionsID
        Public posted_customer_transaction_id As Long
    End Class

    ''' <summary>
    ''' Shape of each element of the allocation response array; only urn is read.
    ''' </summary>
    Private Class returnedValue
        Public urn As String
    End Class


    Public Sub ResetAllCache()
    End Sub

    ''' <summary>
    ''' Holds the URN from the most recent successful post by any of the three post methods; a
    ''' failed post leaves the previous value in place.
    ''' </summary>
    Public Property lastURNposted As Long = 0

    ''' <summary>
    ''' Allocates Amount from a sales receipt against a sales invoice, both given by URN. Returns
    ''' the first urn in the response array, True when that array is empty, and Nothing when the
    ''' response is empty or an exception is caught, so callers must check the result's type as well
    ''' as its value.
    ''' </summary>
    Public Function allocatebyURN(ByRef acc As sage200online, allocationDate As Date, SI_URN As Long, SR_URN As Long, Amount As Double)
        ' Both lookups run before the Try and catch their own errors; each yields 0 for a zero URN
        ' or a failed lookup and -1 for a URN that matches nothing.
        Dim SI_ID As Long = convertUrntoID(SI_URN)
        Dim SR_ID As Long = convertUrntoID(SR_URN)
        Dim tmpjson As String = ""

        Try
            checkCreateAPIClient()

            Dim json As New jsonSerialiser

            ' The allocation is made on the customer currently loaded in acc, so that customer
            ' must own both transactions.
            json.add("customer_id", acc.curDB.customer.rec.id)
            json.add("allocation_date", allocationDate)
            ' Starts with a comma because the allocation_lines array is written as raw text after
            ' the fields added above.
            json.addAppendLine(",""allocation_lines"":[")
            ' The invoice line takes +Amount and the receipt line -Amount, so the two lines net to
            ' zero; Amount 125.5 gives 125.5 and -125.5. InvariantCulture keeps the decimal
            ' separator a full stop on machines whose locale uses a comma.
            json.addAppendLine("{""posted_tran_id"":" & SI_ID & ",""value_to_allocate"":" & Amount.ToString(Globalization.CultureInfo.InvariantCulture) & "},")
            ' Closes both the second object and the array; the trailing comma on the line above
            ' separates the two objects.
            json.addAppendLine("{""posted_tran_id"":" & SR_ID & ",""value_to_allocate"":" & (-Amount).ToString(Globalization.CultureInfo.InvariantCulture) & "}]")


            ' to allocate by urn we first need to convert them into Id and then post the allocation
            'May only work for allocating Sales documents. Not tested for purchase

            tmpjson = apiClient.Post("v1/sales_allocations", json.getJson)
            If tmpjson <> "" Then
                ' The response is read as an array; any other shape throws and lands in the
                ' general catch below.
                Dim objects = JsonConvert.DeserializeObject(Of IEnumerable(Of returnedValue))(
                tmpjson)
                If objects.Count > 0 Then
                    Return objects(0).urn
                End If
                Return True
            End If


        Catch agEx As AggregateException
            HandleAggregateException(agEx)
        Catch apiEx As APIClientLibrary.APIClientException
            HandleAPIClientException(apiEx)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Finds the posted transaction id for a sales URN through the sales transaction view,
    ''' selecting only id and urn. Returns 0 at once for URN 0 without calling the API. Otherwise it
    ''' returns the first match's id, -1 when the result array is empty, and 0 (the function
    ''' default) when the response is empty or an exception is caught.
    ''' </summary>
    Public Function convertUrntoID(ByVal URN As Long) As Long

        If URN = 0 Then
            Return 0
        End If
        Dim tmpjson As String = ""

        Try
            checkCreateAPIClient()


            ' The URN is concatenated into $filter as a number; URN 5012 makes the query end
            ' "$filter=urn eq 5012". Only sales transactions are searched, so purchase URNs will
            ' not resolve.
            tmpjson = apiClient.Get("v1/sales_transaction_views?$select=posted_customer_transaction_id,urn" &
            "&$filter=urn eq " & URN)


            If tmpjson <> "" Then
                Dim objects = JsonConvert.DeserializeObject(Of IEnumerable(Of sales_posted_transactionsID))(
                tmpjson)
                If objects.Count > 0 Then
                    Return objects(0).posted_customer_transaction_id
                End If
                Return -1
            End If


        Catch agEx As AggregateException
            HandleAggregateException(agEx)
        Catch apiEx As APIClientLibrary.APIClientException
            HandleAPIClientException(apiEx)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Posts a sales credit note when transType is exactly "SC" and a sales invoice for any other
    ''' value. On success it returns True and sets urnOrError to transType followed by the new URN.
    ''' On an exception it returns False with the error text in urnOrError; an empty response
    ''' returns False and leaves urnOrError unchanged.
    ''' </summary>
    Public Function postSI_SC(ByRef acc As sage200online, transType As String, rec As HeaderSalesInvoice,
                                                               ByRef urnOrError As String) As Boolean
        Dim OK As Boolean = False
        Dim isInvoice As Boolean = True
        If transType = "SC" Then isInvoice = False
        Dim tmpjson As String = ""
        Try
            checkCreateAPIClient()
            Dim json As New jsonSerialiser
            With rec
                json.add("customer_id", .customer_id)
                ' The header classes start their dates at a placeholder. Replacing it writes back
                ' into the caller's object, because rec is a class instance even though it is
                ' passed ByVal.
                If .transaction_date = DateSerial(1900, 1, 1) Then .transaction_date = Today
                json.add("transaction_date", .transaction_date)
                If isInvoice Then
                    ' Only invoices carry a due date. A defaulted due date is the transaction date
                    ' plus the loaded customer's payment terms, so 30-day terms put it 30 days
                    ' after the transaction date.
                    If .due_date = DateSerial(1900, 1, 1) Then
                        .due_date = DateAdd(DateInterval.Day, acc.curDB.customer.rec.payment_terms_in_days, .transaction_date)
                    End If
                    json.add("due_date", .due_date)
                End If

                ' The exchange rate is sent only when the loaded customer's currency differs from
                ' the base currency; for home-currency documents, exchange_rate on rec is ignored.
                If acc.curDB.customer.rec.currency_iso_code <> acc.curDB.settings.baseCurrencyCode Then
                    json.add("exchange_rate", .exchange_rate)
                End If

                json.add("reference", .reference)
                json.add("second_reference", .second_reference)
                json.add("settled_immediately", .settled_immediately)
                json.add("document_goods_value", .document_goods_value)
                json.add("document_tax_value", .document_tax_value)
                json.add("document_discount_value", .document_discount_value)
                json.add("document_tax_discount", .document_tax_discount)
                json.add("discount_percent", .discount_percent)
                json.add("discount_days", .discount_days)


                ' "tax_analysis_items":[{"id":0,"goods_amount":0,"discount_amount":0,"tax_amount":0,"goods_discount_amount":0}],
                ' "nominal_analysis_items":[{"code":"1210","cost_centre":"1400","department":"1400","narrative":"dd","value":0,"transaction_analysis_code":"101"}],
                Dim ArrCount As Long = 0
                If Not IsNothing(.tax_analysis_items) Then
                    ' Each array is built in its own serialiser and inserted as raw text, so its
                    ' items are not mixed into the header fields.
                    Dim tmparr As New jsonSerialiser
                    tmparr.indent()
                    Dim tmpstr As String = ""

                    For Each taxItem In .tax_analysis_items
                        If ArrCount > 0 Then
                            tmparr.addAppend(",{")
                        Else
                            tmparr.addAppend("{")
                        End If

                        ' Called after each opening brace so that the item's fields are written as
                        ' a new record inside it.
                        tmparr.StartNewRecord()
                        With taxItem
                            tmparr.add("id", .id)
                            tmparr.add("goods_amount", .goods_amount)
                            tmparr.add("discount_amount", .discount_amount)
                            tmparr.add("tax_amount", .tax_amount)
                            tmparr.add("goods_discount_amount", .goods_discount_amount)
                        End With
                        tmparr.addAppend("}")
                        ArrCount += 1
                    Next
                    ' An array with no items, like a Nothing array, is left out of the body
                    ' entirely rather than sent as [].
                    If ArrCount > 0 Then
                        json.addArray("tax_analysis_items", "[" & vbCrLf & tmparr.getJsonSimple & "]")
                    End If
                End If

                If Not IsNothing(.nominal_analysis_items) Then
                    Dim tmparr As New jsonSerialiser
                    tmparr.indent()
                    Dim tmpstr As String = ""
                    ' Reset is required because the tax loop left ArrCount at its item count;
                    ' without it the first nominal item would open with ",{" and the JSON would be
                    ' invalid.
                    ArrCount = 0
                    For Each nominalItem In .nominal_analysis_items
                        If ArrCount > 0 Then
                            tmparr.addAppend(",{")
                        Else
                            tmparr.addAppend("{")
                        End If

                        tmparr.StartNewRecord()
                        With nominalItem
                            tmparr.add("code", .code)
                            tmparr.add("cost_centre", .cost_centre)
                            tmparr.add("department", .department)
                            tmparr.add("narrative", .narrative)
                            tmparr.add("value", .value)
                            tmparr.add("transaction_analysis_code", .transaction_analysis_code)
                        End With
                        tmparr.addAppend("}")
                        ArrCount += 1
                    Next
                    json.indentBack()
                    If ArrCount > 0 Then
                        json.addArray("nominal_analysis_items", "[" & vbCrLf & tmparr.getJsonSimple & "]")
                    End If
                End If
            End With
            ' When logJsonFileName is set, the exact body is written to that file before the post,
            ' so it is kept even if the post fails.
            tmpjson = json.getJson()
            If logJsonFileName <> "" Then Tools.file.WriteTextToFile(logJsonFileName, tmpjson, -1)
            If isInvoice Then
                tmpjson = apiClient.Post("v1/sales_invoices", tmpjson)
            Else
                tmpjson = apiClient.Post("v1/sales_credit_notes", tmpjson)

            End If
            'SC / Sales credit Note
            If tmpjson <> "" Then
                ' The numeric result of ExtractNumbers on the response is taken as the new URN;
                ' transType "SI" and 4711 give urnOrError "SI4711".
                lastURNposted = Tools.Text.ExtractNumbers(tmpjson, 0, 0, 0)
                urnOrError = transType & lastURNposted
                OK = True
            End If

        Catch agEx As AggregateException
            ' HandleAggregateException fills DataErrorText, which is then handed back through
            ' urnOrError.
            HandleAggregateException(agEx)
            urnOrError = DataErrorText

        Catch apiEx As APIClientLibrary.APIClientException
            HandleAPIClientException(apiEx)
            urnOrError = DataErrorText
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
        End Try
        Return OK
    End Function
    ''' <summary>
    ''' Purchase-side counterpart of postSI_SC, posting a credit note only when transType is exactly
    ''' "PC". The due date and currency test come from suppSettings instead of the loaded customer,
    ''' so the caller must pass settings that match supplier_id.
    ''' </summary>
    Public Function postPI_PC(ByRef acc As sage200online, transType As String, rec As HeaderPurchseInvoice,
                                                               ByRef urnOrError As String, suppSettings As supplierExtraSettings) As Boolean
        Dim OK As Boolean = False
        Dim isInvoice As Boolean = True
        If transType = "PC" Then isInvoice = False
        Dim tmpjson As String = ""
        Try
            checkCreateAPIClient()
            Dim json As New jsonSerialiser

            With rec
                json.add("supplier_id", .supplier_id)
                If .transaction_date = DateSerial(1900, 1, 1) Then .transaction_date = Today
                json.add("transaction_date", .transaction_date)
                If isInvoice Then
                    If .due_date = DateSerial(1900, 1, 1) Then
                        ' The due date defaults to paydays after the transaction date, which is 30
                        ' days with the supplierExtraSettings defaults.
                        .due_date = DateAdd(DateInterval.Day, suppSettings.paydays, .transaction_date)
                    End If
                    json.add("due_date", .due_date)
                End If


                ' With default settings suppCurrencyCode is GBP, so the exchange rate is sent only
                ' when the base currency differs or the caller sets another supplier currency.
                If suppSettings.suppCurrencyCode <> acc.curDB.settings.baseCurrencyCode Then


                    json.add("exchange_rate", .exchange_rate)
                End If

                json.add("reference", .reference)
                json.add("second_reference", .second_reference)
                json.add("settled_immediately", .settled_immediately)
                json.add("document_goods_value", .document_goods_value)
                json.add("document_tax_value", .document_tax_value)
                json.add("document_discount_value", .document_discount_value)
                json.add("document_tax_discount", .document_tax_discount)
                json.add("discount_percent", .discount_percent)
                json.add("discount_days", .discount_days)

                ' "tax_analysis_items":[{"id":0,"goods_amount":0,"discount_amount":0,"tax_amount":0,"goods_discount_amount":0}],
                ' "nominal_analysis_items":[{"code":"1210","cost_centre":"1400","department":"1400","narrative":"dd","value":0,"transaction_analysis_code":"101"}],
                Dim ArrCount As Long = 0
                If Not IsNothing(.tax_analysis_items) Then
                    Dim tmparr As New jsonSerialiser
                    tmparr.indent()
                    Dim tmpstr As String = ""

                    For Each taxItem In .tax_analysis_items
                        If ArrCount > 0 Then
                            tmparr.addAppend(",{")
                        Else
                            tmparr.addAppend("{")
                        End If

                        tmparr.StartNewRecord()
                        With taxItem
                            tmparr.add("id", .id)
                            tmparr.add("goods_amount", .goods_amount)
                            tmparr.add("discount_amount", .discount_amount)
                            tmparr.add("tax_amount", .tax_amount)
                            tmparr.add("goods_discount_amount", .goods_discount_amount)
                        End With
                        tmparr.addAppend("}")
                        ArrCount += 1
                    Next
                    If ArrCount > 0 Then
                        json.addArray("tax_analysis_items", "[" & vbCrLf & tmparr.getJsonSimple & "]")
                    End If
                End If

                If Not IsNothing(.nominal_analysis_items) Then
                    Dim tmparr As New jsonSerialiser
                    tmparr.indent()
                    Dim tmpstr As String = ""
                    ' Reset for the same reason as in postSI_SC: the tax loop above leaves
                    ' ArrCount non-zero.
                    ArrCount = 0
                    For Each nominalItem In .nominal_analysis_items
                        If ArrCount > 0 Then
                            tmparr.addAppend(",{")
                        Else
                            tmparr.addAppend("{")
                        End If

                        tmparr.StartNewRecord()
                        With nominalItem
                            tmparr.add("code", .code)
                            tmparr.add("cost_centre", .cost_centre)
                            tmparr.add("department", .department)
                            tmparr.add("narrative", .narrative)
                            tmparr.add("value", .value)
                            tmparr.add("transaction_analysis_code", .transaction_analysis_code)
                        End With
                        tmparr.addAppend("}")
                        ArrCount += 1
                    Next
                    json.indentBack()
                    If ArrCount > 0 Then
                        json.addArray("nominal_analysis_items", "[" & vbCrLf & tmparr.getJsonSimple & "]")
                    End If
                End If
            End With
            tmpjson = json.getJson()
            If logJsonFileName <> "" Then Tools.file.WriteTextToFile(logJsonFileName, tmpjson, -1)
            If isInvoice Then
                tmpjson = apiClient.Post("v1/purchase_invoices", tmpjson)
            Else
                tmpjson = apiClient.Post("v1/purchase_credit_notes", tmpjson)
            End If

            If tmpjson <> "" Then
                ' Same URN extraction as the sales path; lastURNposted is shared, so it reflects
                ' whichever post succeeded last.
                lastURNposted = Tools.Text.ExtractNumbers(tmpjson, 0, 0, 0)
                urnOrError = transType & lastURNposted
                OK = True
            End If

        Catch agEx As AggregateException
            HandleAggregateException(agEx)
            urnOrError = DataErrorText

        Catch apiEx As APIClientLibrary.APIClientException
            HandleAPIClientException(apiEx)
            urnOrError = DataErrorText
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
        End Try
        Return OK
    End Function

    ''' <summary>
    ''' Posts a sales payment when transType is exactly "SA" and a sales receipt otherwise. No due
    ''' date or tax analysis is sent, only nominal analysis. The result and urnOrError follow the
    ''' same rules as postSI_SC.
    ''' </summary>
    Public Function postSR_SA(ByRef acc As sage200online, transType As String, rec As HeaderSalesPaymentOrRecipt,
                                                               ByRef urnOrError As String) As Boolean
        Dim OK As Boolean = False
        Dim isReceipt As Boolean = True
        If transType = "SA" Then isReceipt = False
        Dim tmpjson As String = ""
        Try
            checkCreateAPIClient()

            Dim json As New jsonSerialiser


            With rec

                json.add("customer_id", .customer_id)

                If .transaction_date = DateSerial(1900, 1, 1) Then .transaction_date = Today
                json.add("transaction_date", .transaction_date)
                If isReceipt Then
                Else

                End If

                ' The currency test uses the customer loaded in acc, not customer_id on rec, so
                ' both must refer to the same customer.
                If acc.curDB.customer.rec.currency_iso_code <> acc.curDB.settings.baseCurrencyCode Then
                    json.add("exchange_rate", .exchange_rate)
                End If

                json.add("reference", .reference)
                json.add("second_reference", .second_reference)
                ' Bank and cheque fields are sent as given with no defaults; an unset bank_id or
                ' cheque_currency_id is posted as 0.
                json.add("bank_id", .bank_id)
                json.add("cheque_value", .cheque_value)
                json.add("cheque_currency_id", .cheque_currency_id)
                json.add("customer_cheque_value", .customer_cheque_value)
                json.add("settlement_discount_value", .settlement_discount_value)


                ' Receipts and payments carry only nominal analysis, so ArrCount here tracks
                ' nominal items alone.
                Dim ArrCount As Long = 0

                If Not IsNothing(.nominal_analysis_items) Then
                    Dim tmparr As New jsonSerialiser
                    tmparr.indent()
                    Dim tmpstr As String = ""
                    ArrCount = 0
                    For Each nominalItem In .nominal_analysis_items
                        If ArrCount > 0 Then
                            tmparr.addAppend(",{")
                        Else
                            tmparr.addAppend("{")
                        End If

                        tmparr.StartNewRecord()
                        With nominalItem
                            tmparr.add("code", .code)
                            tmparr.add("cost_centre", .cost_centre)
                            tmparr.add("department", .department)
                            tmparr.add("narrative", .narrative)
                            tmparr.add("value", .value)
                            tmparr.add("transaction_analysis_code", .transaction_analysis_code)
                        End With
                        tmparr.addAppend("}")
                        ArrCount += 1
                    Next
                    json.indentBack()
                    If ArrCount > 0 Then
                        json.addArray("nominal_analysis_items", "[" & vbCrLf & tmparr.getJsonSimple & "]")
                    End If
                End If
            End With

            tmpjson = json.getJson()
            If logJsonFileName <> "" Then Tools.file.WriteTextToFile(logJsonFileName, tmpjson, -1)
            If isReceipt Then
                tmpjson = apiClient.Post("v1/sales_receipts", tmpjson)
            Else
                tmpjson = apiClient.Post("v1/sales_payments", tmpjson)

            End If
            ' An empty response with no exception leaves OK False and urnOrError untouched.
            If tmpjson <> "" Then
                lastURNposted = Tools.Text.ExtractNumbers(tmpjson, 0, 0, 0)
                urnOrError = transType & lastURNposted
                OK = True
            End If

        Catch agEx As AggregateException
            HandleAggregateException(agEx)
            urnOrError = DataErrorText

        Catch apiEx As APIClientLibrary.APIClientException
            HandleAPIClientException(apiEx)
            urnOrError = DataErrorText
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
        End Try
        Return OK
    End Function


    ''' <summary>
    ''' Header for postSR_SA; each field is posted under the key of the same name, and exchange_rate
    ''' is sent only for foreign-currency customers.
    ''' </summary>
    Public Class HeaderSalesPaymentOrRecipt
        Public customer_id As Long
        Public bank_id As Long
        Public cheque_value As Double
        Public cheque_currency_id As Long
        Public customer_cheque_value As Double
        Public transaction_date As Date
        Public exchange_rate As Double = 0
        Public settlement_discount_value As Double
        Public reference As String
        Public second_reference As String

        Public nominal_analysis_items() As invoices_nominal_analysis_items

    End Class

    ''' <summary>
    ''' Header for postSI_SC. Both dates start at the placeholder that postSI_SC replaces with today
    ''' and with the payment-terms due date, so callers can leave them unset.
    ''' </summary>
    Public Class HeaderSalesInvoice
        Public customer_id As Long
        Public transaction_date As Date = DateSerial(1900, 1, 1)
        Public due_date As Date = DateSerial(1900, 1, 1)
        Public exchange_rate As Double = 0
        Public reference As String
        Public second_reference As String
        Public settled_immediately As Boolean
        Public document_goods_value As Double
        Public document_tax_value As Double
        Public document_discount_value As Double
        Public document_tax_discount As Double
        Public discount_percent As Double
        Public discount_days As Int16
        Public tax_analysis_items() As invoices_tax_analysis_items
        Public nominal_analysis_items() As invoices_nominal_analysis_items

    End Class
    ''' <summary>
    ''' Header for postPI_PC, the same shape as HeaderSalesInvoice but keyed by supplier_id;
    ''' defaulted due dates come from supplierExtraSettings.paydays.
    ''' </summary>
    Public Class HeaderPurchseInvoice
        Public supplier_id As Long
        Public transaction_date As Date = DateSerial(1900, 1, 1)
        Public due_date As Date = DateSerial(1900, 1, 1)
        Public exchange_rate As Double = 0
        Public reference As String
        Public second_reference As String
        Public settled_immediately As Boolean
        Public document_goods_value As Double
        Public document_tax_value As Double
        Public document_discount_value As Double
        Public document_tax_discount As Double
        Public discount_percent As Double
        Public discount_days As Int16
        Public tax_analysis_items() As invoices_tax_analysis_items

        Public nominal_analysis_items() As invoices_nominal_analysis_items

    End Class


    ''' <summary>
    ''' One entry of tax_analysis_items; each field is written under the same key in the posted
    ''' array.
    ''' </summary>
    Public Class invoices_tax_analysis_items
        Public id As Long
        Public goods_amount As Double
        Public discount_amount As Double
        Public tax_amount As Double
        Public goods_discount_amount As Double
    End Class

    ''' <summary>
    ''' One entry of nominal_analysis_items, used by all three post methods; value is numeric while
    ''' the codes are strings.
    ''' </summary>
    Public Class invoices_nominal_analysis_items
        Public code As String
        Public cost_centre As String
        Public department As String
        Public narrative As String
        Public value As Double
        Public transaction_analysis_code As String
    End Class

    ''' <summary>
    ''' Supplier data that postPI_PC needs but does not look up: the currency for the exchange-rate
    ''' test and the days used for the default due date. The defaults are GBP and 30.
    ''' </summary>
    Public Class supplierExtraSettings
        Public Property suppCurrencyCode As String = "GBP"
        Public Property paydays As Long = 30
    End Class


End Class
