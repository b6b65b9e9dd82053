Imports APIClientLibrary
Imports Newtonsoft.Json

''' <summary>
''' Builds the request body for sales and purchase orders by hand with jsonSerialiser and posts it.
''' postSO and postPO follow the same steps and differ only in the fields and the endpoint they use.
''' </summary>
Public Class SageLine200transactionOrders
    Public Sub New()
    End Sub

    Public Sub ResetAllCache()
    End Sub

    ''' <summary>
    ''' Posts one sales order with its lines. On success it returns True, with urnOrError set to
    ''' transType plus the new document number. When an exception is caught it returns False, with
    ''' urnOrError set to the error text.
    ''' </summary>
    Public Function postSO(ByRef acc As sage200online, transType As String, rec As sop_orders, ByRef urnOrError As String, Optional Sage200baseCurrency As String = "GBP") As Boolean
        Dim ok As Boolean = False
        Dim ret As String = ""
        Try
            ' apiClient is used for the post further down, so this call has to stay ahead of it.
            Call checkCreateAPIClient()

            Dim tempJsonData As New jsonSerialiser

            With rec
                tempJsonData.add("customer_id", .Customer_id)
                ' The 1900-01-01 date is the default set on sop_orders, so here it means "not set"
                ' and is replaced with today's date. rec is a class instance, so the caller's own
                ' object keeps the new date after the call.
                If .document_date = #1/1/1900# Then .document_date = Today
                tempJsonData.add("document_date", .document_date)
                tempJsonData.add("use_invoice_address", .use_invoice_address)
                tempJsonData.add("settlement_discount_days", .settlement_discount_days)
                tempJsonData.add("settlement_discount_percent", .settlement_discount_percent)
                tempJsonData.add("document_discount_percent", .document_discount_percent)
                tempJsonData.add("document_created_by", .document_created_by)
                ' These dates are not defaulted like document_date, so an unset value goes out as
                ' 1900-01-01.
                tempJsonData.add("requested_delivery_date", .requested_delivery_date)
                tempJsonData.add("promised_delivery_date", .promised_delivery_date)
                tempJsonData.add("analysis_code_1", .analysis_code_1)
                tempJsonData.add("analysis_code_2", .analysis_code_2)
                tempJsonData.add("analysis_code_3", .analysis_code_3)
                tempJsonData.add("analysis_code_4", .analysis_code_4)
                tempJsonData.add("analysis_code_5", .analysis_code_5)
                ' The same flag gates codes 6 to 20 on each line. When it is False, only codes 1
                ' to 5 are sent, both on the header and on the lines.
                If useSageExtraElseStd Then
                    tempJsonData.add("analysis_code_6", .analysis_code_6)
                    tempJsonData.add("analysis_code_7", .analysis_code_7)
                    tempJsonData.add("analysis_code_8", .analysis_code_8)
                    tempJsonData.add("analysis_code_9", .analysis_code_9)
                    tempJsonData.add("analysis_code_10", .analysis_code_10)
                    tempJsonData.add("analysis_code_11", .analysis_code_11)
                    tempJsonData.add("analysis_code_12", .analysis_code_12)
                    tempJsonData.add("analysis_code_13", .analysis_code_13)
                    tempJsonData.add("analysis_code_14", .analysis_code_14)
                    tempJsonData.add("analysis_code_15", .analysis_code_15)
                    tempJsonData.add("analysis_code_16", .analysis_code_16)
                    tempJsonData.add("analysis_code_17", .analysis_code_17)
                    tempJsonData.add("analysis_code_18", .analysis_code_18)
                    tempJsonData.add("analysis_code_19", .analysis_code_19)
                    tempJsonData.add("analysis_code_20", .analysis_code_20)
                End If
                ' lineNo both counts the records written and numbers them. It is declared outside
                ' the If so the count check below sees it.
                Dim lineNo As Long = 0
                If Not IsNothing(.lines) Then
                    Dim lineJson As New jsonSerialiser
                    lineJson.indent()
                    Dim arrayString As String = ""
                    ' Lines are sent in array order, and that order sets each line_number.
                    For Each lineRec As sop_order_lines In .lines
                        ' Records are joined by hand. The first line opens with "{" and every
                        ' later one with ",{", decided by lineNo. lineNo must only increase after
                        ' a record's closing brace, or the commas fall in the wrong place.
                        If lineNo > 0 Then
                            lineJson.addAppend(",{")
                        Else
                            lineJson.addAppend("{")
                        End If
                        ' StartNewRecord follows the opening brace, so each record's fields come
                        ' after its own brace and before the closing one.
                        lineJson.StartNewRecord()
                        With lineRec
                            ' line_number is the 0-based position in .lines (0, 1, 2 ...). The
                            ' line_number field on the record is never read here.
                            lineJson.add("line_number", lineNo)
                            lineJson.add("line_type", .line_type) '	Integer	 	Yes	ENUMERATION	0 = Standard, 1 = Free Text, 2 = Additional Charge, 3 = Comment
                            ' A line_type outside the four enum members matches no case. Such a
                            ' line is sent with only line_number, line_type and the analysis
                            ' codes.
                            Select Case .line_type
                                Case order_return_line_types.Comment
                                    lineJson.add("description", .description) '	String	40	Yes	TEXT	 
                                    lineJson.add("show_on_customer_docs", .show_on_customer_docs) '	Integer	 	No	ENUMERATION	0 or 1
                                    lineJson.add("show_on_picking_list_type", .show_on_picking_list_type) '	Integer	 	No	ENUMERATION	0 = no, 1 = show on picking list, 2 = show but not to be included in goods delivered/invoiced
                                Case order_return_line_types.AdditionalCharge
                                    lineJson.add("code", .code) '	String	40	No	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 	
                                    lineJson.add("tax_code_id", .tax_code_id) '	sco_tax_codes	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	Number	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	Number	 	Yes	TAX	
                                    ' -999 is the default of sop_order_lines.cost_price and marks
                                    ' "no cost price"; only in that case is the key left out. A
                                    ' real cost of exactly -999 can therefore never be sent, while
                                    ' 0 is sent as 0.
                                    If Not .cost_price = -999 Then lineJson.add("cost_price", .cost_price) '	Number	 	No	NET	
                                    lineJson.add("selling_unit_description", .selling_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("selling_unit_price", .selling_unit_price) '	Number	 	No	NON-ZERO NET	
                                Case order_return_line_types.FreeText
                                    lineJson.add("description", .description) '	String	40	Yes	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 	
                                    lineJson.add("tax_code_id", .tax_code_id) '	sco_tax_codes	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	Number	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	Number	 	Yes	TAX	
                                    If Not .cost_price = -999 Then lineJson.add("cost_price", .cost_price) '	Number	 	No	NET	
                                    lineJson.add("selling_unit_description", .selling_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("selling_unit_price", .selling_unit_price) '	Number	 	No	NON-ZERO NET	
                                    lineJson.add("unit_discount_value", .unit_discount_value) '	unit_discount_value	17	No	NET	
                                Case order_return_line_types.Standard
                                    lineJson.add("product_id", .product_id) '	product_id	 	Yes	RECORDSET	
                                    lineJson.add("warehouse_id", .warehouse_id) '	warehouse_id	 	Yes	RECORDSET	
                                    ' Standard lines leave out description when it is empty. In VB
                                    ' a Nothing string also equals "", so an unset description is
                                    ' left out too. The other line types always send it.
                                    If Not .description = "" Then lineJson.add("description", .description) '	String	40	No	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 
                                    lineJson.add("tax_code_id", .tax_code_id) '	tax_code_id	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	line_total_value	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	line_tax_value	 	Yes	TAX	
                                    If Not .cost_price = -999 Then lineJson.add("cost_price", .cost_price) '	Number	 	No	NET	
                                    lineJson.add("selling_unit_description", .selling_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("selling_unit_price", .selling_unit_price) '	Number	 	No	NON-ZERO NET	
                                    lineJson.add("unit_discount_value", .unit_discount_value) '	Number	 	No	TEXT	
                                    ' Unset line dates keep their 1900-01-01 default and are sent
                                    ' as that date.
                                    lineJson.add("requested_delivery_date", .requested_delivery_date) '	Date / Time	 	No	DATE	 
                                    lineJson.add("promised_delivery_date", .promised_delivery_date) ' Date / Time	 	No	DATE	 
                            End Select
                            ' Analysis codes are sent for every line type, comment lines included.
                            lineJson.add("analysis_code_1", .analysis_code_1)
                            lineJson.add("analysis_code_2", .analysis_code_2)
                            lineJson.add("analysis_code_3", .analysis_code_3)
                            lineJson.add("analysis_code_4", .analysis_code_4)
                            lineJson.add("analysis_code_5", .analysis_code_5)
                            If useSageExtraElseStd Then
                                lineJson.add("analysis_code_6", .analysis_code_6)
                                lineJson.add("analysis_code_7", .analysis_code_7)
                                lineJson.add("analysis_code_8", .analysis_code_8)
                                lineJson.add("analysis_code_9", .analysis_code_9)
                                lineJson.add("analysis_code_10", .analysis_code_10)
                                lineJson.add("analysis_code_11", .analysis_code_11)
                                lineJson.add("analysis_code_12", .analysis_code_12)
                                lineJson.add("analysis_code_13", .analysis_code_13)
                                lineJson.add("analysis_code_14", .analysis_code_14)
                                lineJson.add("analysis_code_15", .analysis_code_15)
                                lineJson.add("analysis_code_16", .analysis_code_16)
                                lineJson.add("analysis_code_17", .analysis_code_17)
                                lineJson.add("analysis_code_18", .analysis_code_18)
                                lineJson.add("analysis_code_19", .analysis_code_19)
                                lineJson.add("analysis_code_20", .analysis_code_20)
                            End If
                        End With
                        lineJson.addAppend("}")
                        lineNo += 1
                    Next
                    ' When .lines is Nothing or has no entries, no "lines" key is added at all,
                    ' rather than an empty array.
                    If lineNo > 0 Then
                        ' The array text is "[", a line break, the comma-joined records, then "]".
                        ' The records come from getJsonSimple on the line serialiser, and the
                        ' header uses getJson.
                        Call tempJsonData.addArray("lines", "[" & vbCrLf & lineJson.getJsonSimple & "]")
                    End If
                End If
            End With
            ' The body is read only after the lines array has been added, so it includes the
            ' lines.
            ret = tempJsonData.getJson
            ' The body is written to the log file before the post, so it is there even when the
            ' post throws.
            If logJsonFileName <> "" Then Tools.file.WriteTextToFile(logJsonFileName, ret)
            ret = apiClient.Post("v1/sop_orders", ret) '$base/company.api/sop_orders
            ' Any non-empty response counts as success. An empty response returns False without
            ' assigning urnOrError, so the caller keeps whatever value it passed in.
            If ret <> "" Then
                ' The document number is taken from the part of the response between "document_no"
                ' and "document_date". It depends on both keys being in the response in that
                ' order.
                Dim docNo As String = Tools.Tags.HTMLGetSection("document_no", ret, "document_date")
                ' The returned reference is transType followed by what ExtractNumbers keeps from
                ' that section. The prefix therefore always comes from the caller, not from the
                ' response.
                urnOrError = transType & Tools.Text.ExtractNumbers(docNo)
                ok = True
                Return ok
            End If
        Catch ex As AggregateException
            Call HandleAggregateException(ex)
            urnOrError = DataErrorText
        Catch ex As APIClientLibrary.APIClientException
            Call HandleAPIClientException(ex)
            urnOrError = DataErrorText
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Posts one purchase order. The result rules are the same as for postSO, with supplier fields
    ''' and the pop_orders endpoint.
    ''' </summary>
    Public Function postPO(ByRef acc As sage200online, transType As String, rec As pop_orders, ByRef urnOrError As String, Optional Sage200baseCurrency As String = "GBP") As Boolean
        Dim ok As Boolean = False
        Dim ret As String = ""
        Try
            Call checkCreateAPIClient()

            Dim tempJsonData As New jsonSerialiser

            With rec
                tempJsonData.add("supplier_id", .supplier_id)
                ' Same 1900-01-01 "not set" rule as in postSO. The caller's pop_orders object
                ' keeps today's date afterwards.
                If .document_date = #1/1/1900# Then .document_date = Today
                tempJsonData.add("document_date", .document_date)
                tempJsonData.add("settlement_discount_days", .settlement_discount_days)
                tempJsonData.add("settlement_discount_percent", .settlement_discount_percent)
                tempJsonData.add("document_discount_percent", .document_discount_percent)
                ' Not defaulted, so an unset requested date goes out as 1900-01-01.
                tempJsonData.add("requested_delivery_date", .requested_delivery_date)
                tempJsonData.add("analysis_code_1", .analysis_code_1)
                tempJsonData.add("analysis_code_2", .analysis_code_2)
                tempJsonData.add("analysis_code_3", .analysis_code_3)
                tempJsonData.add("analysis_code_4", .analysis_code_4)
                tempJsonData.add("analysis_code_5", .analysis_code_5)
                ' When the flag is False, only codes 1 to 5 are sent, on the header and on each
                ' line.
                If useSageExtraElseStd Then
                    tempJsonData.add("analysis_code_6", .analysis_code_6)
                    tempJsonData.add("analysis_code_7", .analysis_code_7)
                    tempJsonData.add("analysis_code_8", .analysis_code_8)
                    tempJsonData.add("analysis_code_9", .analysis_code_9)
                    tempJsonData.add("analysis_code_10", .analysis_code_10)
                    tempJsonData.add("analysis_code_11", .analysis_code_11)
                    tempJsonData.add("analysis_code_12", .analysis_code_12)
                    tempJsonData.add("analysis_code_13", .analysis_code_13)
                    tempJsonData.add("analysis_code_14", .analysis_code_14)
                    tempJsonData.add("analysis_code_15", .analysis_code_15)
                    tempJsonData.add("analysis_code_16", .analysis_code_16)
                    tempJsonData.add("analysis_code_17", .analysis_code_17)
                    tempJsonData.add("analysis_code_18", .analysis_code_18)
                    tempJsonData.add("analysis_code_19", .analysis_code_19)
                    tempJsonData.add("analysis_code_20", .analysis_code_20)
                End If
                '	Pop_order_lines		 	No	RECORDSET	
                Dim lineNo As Long = 0
                If Not IsNothing(.lines) Then
                    Dim lineJson As New jsonSerialiser
                    lineJson.indent()
                    Dim arrayString As String = ""
                    For Each lineRec As pop_order_lines In .lines
                        ' Same hand-built comma joining as in postSO. lineNo must only increase
                        ' after the closing brace.
                        If lineNo > 0 Then
                            lineJson.addAppend(",{")
                        Else
                            lineJson.addAppend("{")
                        End If
                        lineJson.StartNewRecord()
                        With lineRec
                            ' 0-based position in .lines. The record's own line_number field is
                            ' not read.
                            lineJson.add("line_number", lineNo)
                            lineJson.add("line_type", .line_type) '	Integer	 	Yes	ENUMERATION	0 = Standard, 1 = Free Text, 2 = Additional Charge, 3 = Comment
                            ' A line_type outside the four members gets only line_number,
                            ' line_type and the analysis codes.
                            Select Case .line_type
                                Case order_return_line_types.Comment
                                    lineJson.add("description", .description) '	String	40	Yes	TEXT	 
                                    lineJson.add("show_on_supplier_docs", .show_on_supplier_docs) '	Integer	 	No	ENUMERATION	0 or 1
                                    lineJson.add("show_on_picking_list_type", .show_on_picking_list_type) '	Integer	 	No	ENUMERATION	0 = no, 1 = show on picking list, 2 = show but not to be included in goods delivered/invoiced
                                Case order_return_line_types.AdditionalCharge
                                    lineJson.add("code", .code) '	String	40	No	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 	
                                    lineJson.add("tax_code_id", .tax_code_id) '	sco_tax_codes	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	Number	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	Number	 	Yes	TAX	
                                    ' Purchase lines have no cost price, so additional-charge and
                                    ' free-text lines send the buying unit fields instead.
                                    lineJson.add("buying_unit_description", .buying_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("unit_buying_price", .unit_buying_price) '	Number	 	No	NON-ZERO NET	
                                Case order_return_line_types.FreeText
                                    lineJson.add("description", .description) '	String	40	Yes	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 	
                                    lineJson.add("tax_code_id", .tax_code_id) '	sco_tax_codes	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	Number	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	Number	 	Yes	TAX	
                                    lineJson.add("buying_unit_description", .buying_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("unit_buying_price", .unit_buying_price) '	Number	 	No	NON-ZERO NET	
                                    lineJson.add("unit_discount_value", .unit_discount_value) '	unit_discount_value	17	No	NET	
                                Case order_return_line_types.Standard
                                    lineJson.add("product_id", .product_id) '	product_id	 	Yes	RECORDSET	
                                    lineJson.add("warehouse_id", .warehouse_id) '	warehouse_id	 	Yes	RECORDSET	
                                    ' An empty or Nothing description is left out on standard
                                    ' lines only.
                                    If Not .description = "" Then lineJson.add("description", .description) '	String	40	No	TEXT	
                                    lineJson.add("line_quantity", .line_quantity) '	Number	 	No	NUMERIC 
                                    lineJson.add("tax_code_id", .tax_code_id) '	tax_code_id	 	Yes	RECORDSET	
                                    lineJson.add("line_total_value", .line_total_value) '	line_total_value	 	Yes	NET	
                                    lineJson.add("line_tax_value", .line_tax_value) '	line_tax_value	 	Yes	TAX	
                                    lineJson.add("buying_unit_description", .buying_unit_description) '	String	12	No	TEXT	
                                    lineJson.add("unit_buying_price", .unit_buying_price) '	Number	 	No	NON-ZERO NET	
                                    lineJson.add("unit_discount_value", .unit_discount_value) '	Number	 	No	TEXT	
                                    ' An unset line date keeps its 1900-01-01 default and is sent
                                    ' as that date.
                                    lineJson.add("requested_delivery_date", .requested_delivery_date) '	Date / Time	 	No	DATE	
                                    lineJson.add("supplier_part_ref", .supplier_part_ref) '	String	20 	No	TEXT	
                            End Select
                            lineJson.add("analysis_code_1", .analysis_code_1)
                            lineJson.add("analysis_code_2", .analysis_code_2)
                            lineJson.add("analysis_code_3", .analysis_code_3)
                            lineJson.add("analysis_code_4", .analysis_code_4)
                            lineJson.add("analysis_code_5", .analysis_code_5)
                            If useSageExtraElseStd Then
                                lineJson.add("analysis_code_6", .analysis_code_6)
                                lineJson.add("analysis_code_7", .analysis_code_7)
                                lineJson.add("analysis_code_8", .analysis_code_8)
                                lineJson.add("analysis_code_9", .analysis_code_9)
                                lineJson.add("analysis_code_10", .analysis_code_10)
                                lineJson.add("analysis_code_11", .analysis_code_11)
                                lineJson.add("analysis_code_12", .analysis_code_12)
                                lineJson.add("analysis_code_13", .analysis_code_13)
                                lineJson.add("analysis_code_14", .analysis_code_14)
                                lineJson.add("analysis_code_15", .analysis_code_15)
                                lineJson.add("analysis_code_16", .analysis_code_16)
                                lineJson.add("analysis_code_17", .analysis_code_17)
                                lineJson.add("analysis_code_18", .analysis_code_18)
                                lineJson.add("analysis_code_19", .analysis_code_19)
                                lineJson.add("analysis_code_20", .analysis_code_20)
                            End If
                        End With
                        lineJson.addAppend("}")
                        lineNo += 1
                    Next
                    ' No "lines" key is added when .lines is Nothing or has no entries.
                    If lineNo > 0 Then
                        Call tempJsonData.addArray("lines", "[" & vbCrLf & lineJson.getJsonSimple & "]")
                    End If
                End If
            End With
            ret = tempJsonData.getJson
            ' Written before the post, so the logged body remains after a failed post.
            If logJsonFileName <> "" Then Tools.file.WriteTextToFile(logJsonFileName, ret)
            ret = apiClient.Post("v1/pop_orders", ret) '$base/company.api/pop_orders
            ' An empty response returns False and leaves urnOrError as the caller passed it.
            If ret <> "" Then
                ' The document number is read from between "document_no" and "document_date" in
                ' the response, as in postSO.
                Dim docNo As String = Tools.Tags.HTMLGetSection("document_no", ret, "document_date")
                urnOrError = transType & Tools.Text.ExtractNumbers(docNo)
                ok = True
                Return ok
            End If
        Catch ex As AggregateException
            Call HandleAggregateException(ex)
            urnOrError = DataErrorText
        Catch ex As APIClientLibrary.APIClientException
            Call HandleAPIClientException(ex)
            urnOrError = DataErrorText
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
        End Try
        Return ok
    End Function
#Region "typesandenums"
    ''' <summary>
    ''' Members take the implicit values 0 to 3 in this order, and line_type is sent as that number,
    ''' matching 0 = Standard, 1 = Free Text, 2 = Additional Charge, 3 = Comment. Reordering or
    ''' inserting members changes the number the service receives.
    ''' </summary>
    Public Enum order_return_line_types
        Standard
        FreeText
        AdditionalCharge
        Comment
    End Enum

    ''' <summary>
    ''' The implicit values 0, 1 and 2 match the picking list codes on the line fields. Those fields
    ''' are Long, so a member assigned to them is stored as its number.
    ''' </summary>
    Public Enum sop_show_on_picking_list_types
        DoNotShow
        Show
        ShowButExclude
    End Enum
#End Region

    ''' <summary>
    ''' Header for a sales order. Its dates default to 1900-01-01, and postSO treats that as "not
    ''' set" only for document_date. postSO does not send document_no or customer_document_no.
    ''' </summary>
    Public Class sop_orders '  pop_orders same data without sop in the names (e.g. supplier instead of customer and pop at start)
        '	Customer	sco_customers	 	Yes	RECORDSET	Account (customer account ref).
        ''' <summary>
        ''' Account (customer account ref).
        ''' </summary>
        Public Property Customer_id As Long '	long	 	Yes	RECORDSET	Account (customer account ref).
        '	Document_no	Document_no	20	No	TEXT	Read-only
        Public Property document_no As String '	Document_no	20	No	TEXT	Read-only
        '	Document_date	Date / Time	 	No	ORDER DATE	
        Public Property document_date As Date = #1/1/1900# '	Date / Time	 	No	ORDER DATE	
        '	Customer_document_no	String	20	No	TEXT	Optional text field.
        Public Property customer_document_no As String '	String	20	No	TEXT	Optional text field.
        '	Use_invoice_address	Boolean	 	No	 	
        Public Property use_invoice_address As Boolean '	Boolean	 	No	 	
        '	Settlement_discount_days	Integer	 	No	NON-NEGATIVE INTEGER	
        Public Property settlement_discount_days As Long '	Integer	 	No	NON-NEGATIVE INTEGER	
        '	Settlement_discount_percent	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)
        Public Property settlement_discount_percent As Double '	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)
        '	Document_discount_percent	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)	
        Public Property document_discount_percent As Double '	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)	
        '	Document_created_by	String	16	No	 	
        Public Property document_created_by As String '	String	16	No	 	
        '	Requested_delivery_date	Date / Time	 	No	DATE	 
        Public Property requested_delivery_date As Date = #1/1/1900# '	Date / Time	 	No	DATE	 
        '	Promised_delivery_date	Date / Time	 	No	DATE	 
        Public Property promised_delivery_date As Date = #1/1/1900# ' Date / Time	 	No	DATE	 
        '	Analysis_code_1	String	6	No	 	Optional analysis fields.
        Public Property analysis_code_1 As String '	String	6	No	 	Optional analysis fields.
        '	Analysis_code_2	String	6	No	 	
        Public Property analysis_code_2 As String '	String	6	No	 	
        '	Analysis_code_3	String	6	No	 	
        Public Property analysis_code_3 As String '	String	6	No	 	
        '	Analysis_code_4	String	6	No	 	
        Public Property analysis_code_4 As String '	String	6	No	 	
        ' Analysis_code_5	String	6	No	 	
        Public Property analysis_code_5 As String '	String	6	No	 	
        '	Analysis_code_6	String	6	No	 	Optional analysis fields.
        Public Property analysis_code_6 As String '	String	6	No	 	Optional analysis fields.
        '	Analysis_code_7	String	6	No	 	
        Public Property analysis_code_7 As String '	String	6	No	 	
        '	Analysis_code_8	String	6	No	 	
        Public Property analysis_code_8 As String '	String	6	No	 	
        '	Analysis_code_9	String	6	No	 	
        Public Property analysis_code_9 As String '	String	6	No	 	
        ' Analysis_code_10	String	6	No	 	
        Public Property analysis_code_10 As String '	String	6	No	 	
        '	Analysis_code_11	String	9	No	 	Optional analysis fields.
        Public Property analysis_code_11 As String '	String	9	No	 	Optional analysis fields.
        '	Analysis_code_12	String	9	No	 	
        Public Property analysis_code_12 As String '	String	9	No	 	
        '	Analysis_code_13	String	9	No	 	
        Public Property analysis_code_13 As String '	String	9	No	 	
        '	Analysis_code_14	String	9	No	 	
        Public Property analysis_code_14 As String '	String	9	No	 	
        ' Analysis_code_15	String	9	No	 	
        Public Property analysis_code_15 As String '	String	9	No	 	
        '	Analysis_code_16	String	15	No	 	Optional analysis fields.
        Public Property analysis_code_16 As String '	String	15	No	 	Optional analysis fields.
        '	Analysis_code_17	String	15	No	 	
        Public Property analysis_code_17 As String '	String	15	No	 	
        '	Analysis_code_18	String	15	No	 	
        Public Property analysis_code_18 As String '	String	15	No	 	
        '	Analysis_code_19	String	15	No	 	
        Public Property analysis_code_19 As String '	String	15	No	 	
        ' Analysis_code_20	String	15	No	 	
        Public Property analysis_code_20 As String '	String	15	No	 	
        '	Sop_order_lines		 	No	RECORDSET	
        Public Property lines As sop_order_lines()
    End Class

    ''' <summary>
    ''' Header for a purchase order. postPO does not send document_no, customer_document_no or
    ''' document_originator_id.
    ''' </summary>
    Public Class pop_orders
        '	Supplier	 	Yes	RECORDSET	Account (supplier account ref).
        ''' <summary>
        ''' Account (supplier account ref).
        ''' </summary>
        Public Property supplier_id As Long '	long	 	Yes	RECORDSET	Account (supplier account ref).
        '	Document_no	Document_no	20	No	TEXT	Read-only
        Public Property document_no As String '	Document_no	20	No	TEXT	Read-only
        '	Document_date	Date / Time	 	No	ORDER DATE	
        Public Property document_date As Date = #1/1/1900# '	Date / Time	 	No	ORDER DATE	
        '	Customer_document_no	String	20	No	TEXT	Optional text field.
        Public Property customer_document_no As String '	String	20	No	TEXT	Optional text field.
        '	Settlement_discount_days	Integer	 	No	NON-NEGATIVE INTEGER	
        Public Property settlement_discount_days As Long '	Integer	 	No	NON-NEGATIVE INTEGER	
        '	Settlement_discount_percent	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)
        Public Property settlement_discount_percent As Double '	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)
        '	Document_discount_percent	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)	
        Public Property document_discount_percent As Double '	Number	 	No	DISCOUNT RATE (negative or positive 11,8; default 0)	
        '	Document_originator_id	Long	 	Yes	RECORDSET	 
        Public Property document_originator_id As Long '	Long	 	Yes	RECORDSET	 
        '	Requested_delivery_date	Date / Time	 	No	DATE	
        Public Property requested_delivery_date As Date = #1/1/1900# '	Date / Time	 	No	DATE	 
        '	Analysis_code_1	String	6	No	 	Optional analysis fields.
        Public Property analysis_code_1 As String '	String	6	No	 	Optional analysis fields.
        '	Analysis_code_2	String	6	No	 	
        Public Property analysis_code_2 As String '	String	6	No	 	
        '	Analysis_code_3	String	6	No	 	
        Public Property analysis_code_3 As String '	String	6	No	 	
        '	Analysis_code_4	String	6	No	 	
        Public Property analysis_code_4 As String '	String	6	No	 	
        ' Analysis_code_5	String	6	No	 	
        Public Property analysis_code_5 As String '	String	6	No	 	
        '	Analysis_code_6	String	6	No	 	Optional analysis fields.
        Public Property analysis_code_6 As String '	String	6	No	 	Optional analysis fields.
        '	Analysis_code_7	String	6	No	 	
        Public Property analysis_code_7 As String '	String	6	No	 	
        '	Analysis_code_8	String	6	No	 	
        Public Property analysis_code_8 As String '	String	6	No	 	
        '	Analysis_code_9	String	6	No	 	
        Public Property analysis_code_9 As String '	String	6	No	 	
        ' Analysis_code_10	String	6	No	 	
        Public Property analysis_code_10 As String '	String	6	No	 	
        '	Analysis_code_11	String	9	No	 	Optional analysis fields.
        Public Property analysis_code_11 As String '	String	9	No	 	Optional analysis fields.
        '	Analysis_code_12	String	9	No	 	
        Public Property analysis_code_12 As String '	String	9	No	 	
        '	Analysis_code_13	String	9	No	 	
        Public Property analysis_code_13 As String '	String	9	No	 	
        '	Analysis_code_14	String	9	No	 	
        Public Property analysis_code_14 As String '	String	9	No	 	
        ' Analysis_code_15	String	9	No	 	
        Public Property analysis_code_15 As String '	String	9	No	 	
        '	Analysis_code_16	String	15	No	 	Optional analysis fields.
        Public Property analysis_code_16 As String '	String	15	No	 	Optional analysis fields.
        '	Analysis_code_17	String	15	No	 	
        Public Property analysis_code_17 As String '	String	15	No	 	
        '	Analysis_code_18	String	15	No	 	
        Public Property analysis_code_18 As String '	String	15	No	 	
        '	Analysis_code_19	String	15	No	 	
        Public Property analysis_code_19 As String '	String	15	No	 	
        ' Analysis_code_20	String	15	No	 	
        Public Property analysis_code_20 As String '	String	15	No	 	
        '	Pop_order_lines		 	No	RECORDSET	
        Public Property lines As pop_order_lines()
    End Class

    ''' <summary>
    ''' One purchase order line, held in public fields. postPO reads only the fields for the line's
    ''' type plus the analysis codes. unit_discount_percent, the read-only quantities and
    ''' date_time_updated are never sent.
    ''' </summary>
    Public Class pop_order_lines
        '	Line_number	Sopol_line_number	6	No	NON-NEGATIVE INTEGER	Not used for add.
        Public line_number As Long '	Sopol_line_number	6	No	NON-NEGATIVE INTEGER	Not used for add.
        '	Line_type	Sopol_line_type	1	Yes	SOP_ORDER_LINE_TYPES	
        Public line_type As order_return_line_types '	Sopol_line_type	1	Yes	SOP_ORDER_LINE_TYPES	
        '	Pop_order_id	Read-only	 	No	RECORDSET	 
        Public pop_order_id As Long '	Read-only	 	No	RECORDSET	 
        '	Code	Sopol_add_ch_code	1	Depends	TEXT	Add Charge Code
        Public code As String '	Sopol_add_ch_code	1	Depends	TEXT	Add Charge Code
        '	Description	Sopol_description	40	Yes	TEXT	 
        Public description As String '	Sopol_description	40	Yes	TEXT	 
        '	Product_id	Sopol_product_code	1	No	RECORDSET	 
        Public product_id As Long '	Sopol_product_code	1	No	RECORDSET	 
        '	Warehouse_id	sit_warehouse	 	No	RECORDSET	 
        Public warehouse_id As Long '	sit_warehouse	 	No	RECORDSET	 
        '	Supplier_part_ref	Sopol_supplier_part_ref	20	No	TEXT	For direct delivery
        Public supplier_part_ref As String '	Sopol_supplier_part_ref	20	No	TEXT	For direct delivery
        '	For_direct_delivery	?			Read-only
        Public for_direct_delivery As Boolean '	?			Read-only
        '	Show_on_supplier_docs	?			No	YES_NO	
        Public show_on_supplier_docs As Boolean '	?			No	YES_NO	
        '	Confirmation_intent_type	?			Read-only	 	Not used for add.
        Public confirmation_intent_type As String '	?			Read-only	 	Not used for add.
        '	Tax_code_id	?	 	No	RECORDSET	 
        Public tax_code_id As Long '	?	 	No	RECORDSET	 
        '	Line_quantity	Sopl_line_quantity	 	Depends	NUMERIC 	
        Public line_quantity As Double '	Sopl_line_quantity	 	Depends	NUMERIC 	
        '	Receipt_return_quantity	Sopol_despatch_receipt_quantity	 	Read-only	NUMERIC 	Not used for add.
        Public receipt_return_quantity As Double '	Sopol_despatch_receipt_quantity	 	Read-only	NUMERIC 	Not used for add.
        '	Invoice_credit_quantity	Sopol_invoice_credit_quantity	 	Read-only	NUMERIC 	Not used for add.
        Public invoice_credit_quantity As Double '	Sopol_invoice_credit_quantity	 	Read-only	NUMERIC 	Not used for add.
        '	Buying_unit_description	Sopol_buy_unit_des	12	No	TEXT	
        Public buying_unit_description As String '	Sopol_buy_unit_des	12	No	TEXT	
        '	Unit_buying_price	Sopol_unit_buy_price	 	No	NON-ZERO NET	
        Public unit_buying_price As Double '	Sopol_unit_buy_price	 	No	NON-ZERO NET	
        '	Unit_discount_percent	Sopol_unit_dis_percent	 	No	DISCOUNT RATE	
        Public unit_discount_percent As Double '	Sopol_unit_dis_percent	 	No	DISCOUNT RATE	
        '	Unit_discount_value	Sopol_unit_dis_value	17	No	NET	
        Public unit_discount_value As Double '	Sopol_unit_dis_value	17	No	NET	
        '	Show_on_picking_list_type	Sopol_show_on_pl_type	1	No	SHOW_ON_PL_TYPE	
        Public show_on_picking_list_type As Long '	Sopol_show_on_pl_type	1	No	SHOW_ON_PL_TYPE	
        '	Line_total_value	Sopol_line_total_value	 	Yes	NET	
        Public line_total_value As Double '	Sopol_line_total_value	 	Yes	NET	
        '	Line_tax_value	SopolCalcTaxAmountV	 	Yes	TAX	
        Public line_tax_value As Double '	SopolCalcTaxAmountV	 	Yes	TAX	
        '	Requested_delivery_date	Sopol_rdd	 	No	DATE	
        Public requested_delivery_date As Date = #1/1/1900# '	Sopol_rdd	 	No	DATE	
        '	Analysis_code_1	Sopol_ana_code1	6	No	 	Optional analysis fields.
        Public analysis_code_1 As String '	Sopol_ana_code1	6	No	 	Optional analysis fields.
        '	Analysis_code_2	Sopol_ana_code2	6	No	 	
        Public analysis_code_2 As String '	Sopol_ana_code2	6	No	 	
        '	Analysis_code_3	Sopol_ana_code3	6	No	 	
        Public analysis_code_3 As String '	Sopol_ana_code3	6	No	 	
        '	Analysis_code_4	Sopol_ana_code4	6	No	 	
        Public analysis_code_4 As String '	Sopol_ana_code4	6	No	 	
        ' Analysis_code_5	Sopol_ana_code5	6	No	 	
        Public analysis_code_5 As String '	Sopol_ana_code5	6	No	 	
        '	Analysis_code_6	Sopol_ana_code6	6	No	 	Optional analysis fields.
        Public analysis_code_6 As String '	Sopol_ana_code6	6	No	 	Optional analysis fields.
        '	Analysis_code_7	Sopol_ana_code7	6	No	 	
        Public analysis_code_7 As String '	Sopol_ana_code7	6	No	 	
        '	Analysis_code_8	Sopol_ana_code8	6	No	 	
        Public analysis_code_8 As String '	Sopol_ana_code8	6	No	 	
        '	Analysis_code_9	Sopol_ana_code9	6	No	 	
        Public analysis_code_9 As String '	Sopol_ana_code9	6	No	 	
        ' Analysis_code_10	Sopol_ana_code10	6	No	 	
        Public analysis_code_10 As String '	Sopol_ana_code10	6	No	 	
        '	Analysis_code_11	Sopol_ana_code11	9	No	 	Optional analysis fields.
        Public analysis_code_11 As String '	Sopol_ana_code11	9	No	 	Optional analysis fields.
        '	Analysis_code_12	Sopol_ana_code12	9	No	 	
        Public analysis_code_12 As String '	Sopol_ana_code12	9	No	 	
        '	Analysis_code_13	Sopol_ana_code13	9	No	 	
        Public analysis_code_13 As String '	Sopol_ana_code13	9	No	 	
        '	Analysis_code_14	Sopol_ana_code14	9	No	 	
        Public analysis_code_14 As String '	Sopol_ana_code14	9	No	 	
        ' Analysis_code_15	Sopol_ana_code15	9	No	 	
        Public analysis_code_15 As String '	Sopol_ana_code15	9	No	 	
        '	Analysis_code_16	Sopol_ana_code16	15	No	 	Optional analysis fields.
        Public analysis_code_16 As String '	Sopol_ana_code16	15	No	 	Optional analysis fields.
        '	Analysis_code_17	Sopol_ana_code17	15	No	 	
        Public analysis_code_17 As String '	Sopol_ana_code17	15	No	 	
        '	Analysis_code_18	Sopol_ana_code18	15	No	 	
        Public analysis_code_18 As String '	Sopol_ana_code18	15	No	 	
        '	Analysis_code_19	Sopol_ana_code19	15	No	 	
        Public analysis_code_19 As String '	Sopol_ana_code19	15	No	 	
        ' Analysis_code_20	Sopol_ana_code20	15	No	 	
        Public analysis_code_20 As String '	Sopol_ana_code20	15	No	 	
        '	Date_time_updated	sopol_date_time_updated		Yes	DATETIME	
        Public date_time_updated As Date = #1/1/1900# '	sopol_date_time_updated		Yes	DATETIME	
    End Class

    ''' <summary>
    ''' One sales order line, held in public fields. cost_price defaults to -999 so that postSO can
    ''' tell an unset cost from a real one, 0 included. unit_discount_percent, the read-only
    ''' quantities and date_time_updated are never sent.
    ''' </summary>
    Public Class sop_order_lines
        '	Line_number	Sopol_line_number	6	No	NON-NEGATIVE INTEGER	Not used for add.
        Public line_number As Long '	Sopol_line_number	6	No	NON-NEGATIVE INTEGER	Not used for add.
        '	Line_type	Sopol_line_type	1	Yes	SOP_ORDER_LINE_TYPES	
        Public line_type As order_return_line_types '	Sopol_line_type	1	Yes	SOP_ORDER_LINE_TYPES	
        '	Sop_order_id	Sopol_order_id	Document_no	No	RECORDSET	 
        Public sop_order_id As Long '	Sopol_order_id	Document_no	No	RECORDSET	 
        '	Code	Sopol_add_ch_code	1	Depends	TEXT	Add Charge Code
        Public code As String '	Sopol_add_ch_code	1	Depends	TEXT	Add Charge Code
        '	Product_id	Sopol_product_code	1	No	RECORDSET	 
        Public product_id As Long '	Sopol_product_code	1	No	RECORDSET	 
        '	Warehouse_id	sit_warehouse	 	No	RECORDSET	 
        Public warehouse_id As Long '	sit_warehouse	 	No	RECORDSET	 
        '	Description	Sopol_description	40	Yes	TEXT	 
        Public description As String '	Sopol_description	40	Yes	TEXT	 
        '	Tax_code_id	?	 	No	RECORDSET	 
        Public tax_code_id As Long '	?	 	No	RECORDSET	 
        '	Line_quantity	Sopl_line_quantity	 	Depends	NUMERIC 	
        Public line_quantity As Double '	Sopl_line_quantity	 	Depends	NUMERIC 	
        '	Allocated_quantity	Sopol_allocated_quantity	 	Read-only	NUMERIC 	Not used for add.
        Public allocated_quantity As Double '	Sopol_allocated_quantity	 	Read-only	NUMERIC 	Not used for add.
        '	Despatch_receipt_quantity	Sopol_despatch_receipt_quantity	 	Read-only	NUMERIC 	Not used for add.
        Public despatch_receipt_quantity As Double '	Sopol_despatch_receipt_quantity	 	Read-only	NUMERIC 	Not used for add.
        '	Invoice_credit_quantity	Sopol_invoice_credit_quantity	 	Read-only	NUMERIC 	Not used for add.
        Public invoice_credit_quantity As Double '	Sopol_invoice_credit_quantity	 	Read-only	NUMERIC 	Not used for add.
        '	Selling_unit_description	Sopol_sell_unit_des	12	No	TEXT	
        Public selling_unit_description As String '	Sopol_sell_unit_des	12	No	TEXT	
        '	Selling_unit_price	Sopol_unit_sell_price	 	No	NON-ZERO NET	
        Public selling_unit_price As Double '	Sopol_unit_sell_price	 	No	NON-ZERO NET	
        '	Unit_discount_percent	Sopol_unit_dis_percent	 	No	DISCOUNT RATE	
        Public unit_discount_percent As Double '	Sopol_unit_dis_percent	 	No	DISCOUNT RATE	
        '	Unit_discount_value	Sopol_unit_dis_value	17	No	NET	
        Public unit_discount_value As Double '	Sopol_unit_dis_value	17	No	NET	
        '	Cost_price	Sopol_cost_price	 	No	NET	
        Public cost_price As Double = -999 '	Sopol_cost_price	 	No	NET	
        '	Show_on_customer_docs	?			No	YES_NO	
        Public show_on_customer_docs As Boolean '	?			No	YES_NO	
        '	Show_on_picking_list_type	Sopol_show_on_pl_type	1	No	SHOW_ON_PL_TYPE	
        Public show_on_picking_list_type As Long '	Sopol_show_on_pl_type	1	No	SHOW_ON_PL_TYPE	
        '	Line_total_value	Sopol_line_total_value	 	Yes	NET	
        Public line_total_value As Double '	Sopol_line_total_value	 	Yes	NET	
        '	Line_tax_value	SopolCalcTaxAmountV	 	Yes	TAX	
        Public line_tax_value As Double '	SopolCalcTaxAmountV	 	Yes	TAX	
        '	Requested_delivery_date	Sopol_rdd	 	No	DATE	
        Public requested_delivery_date As Date = #1/1/1900# '	Sopol_rdd	 	No	DATE	
        '	Promised_delivery_date	Sopol_pdd	 	No	DATE	
        Public promised_delivery_date As Date = #1/1/1900# '	Sopol_pdd	 	No	DATE	
        '	Analysis_code_1	Sopol_ana_code1	6	No	 	Optional analysis fields.
        Public analysis_code_1 As String '	Sopol_ana_code1	6	No	 	Optional analysis fields.
        '	Analysis_code_2	Sopol_ana_code2	6	No	 	
        Public analysis_code_2 As String '	Sopol_ana_code2	6	No	 	
        '	Analysis_code_3	Sopol_ana_code3	6	No	 	
        Public analysis_code_3 As String '	Sopol_ana_code3	6	No	 	
        '	Analysis_code_4	Sopol_ana_code4	6	No	 	
        Public analysis_code_4 As String '	Sopol_ana_code4	6	No	 	
        ' Analysis_code_5	Sopol_ana_code5	6	No	 	
        Public analysis_code_5 As String '	Sopol_ana_code5	6	No	 	
        '	Analysis_code_6	Sopol_ana_code6	6	No	 	Optional analysis fields.
        Public analysis_code_6 As String '	Sopol_ana_code6	6	No	 	Optional analysis fields.
        '	Analysis_code_7	Sopol_ana_code7	6	No	 	
        Public analysis_code_7 As String '	Sopol_ana_code7	6	No	 	
        '	Analysis_code_8	Sopol_ana_code8	6	No	 	
        Public analysis_code_8 As String '	Sopol_ana_code8	6	No	 	
        '	Analysis_code_9	Sopol_ana_code9	6	No	 	
        Public analysis_code_9 As String '	Sopol_ana_code9	6	No	 	
        ' Analysis_code_10	Sopol_ana_code10	6	No	 	
        Public analysis_code_10 As String '	Sopol_ana_code10	6	No	 	
        '	Analysis_code_11	Sopol_ana_code11	9	No	 	Optional analysis fields.
        Public analysis_code_11 As String '	Sopol_ana_code11	9	No	 	Optional analysis fields.
        '	Analysis_code_12	Sopol_ana_code12	9	No	 	
        Public analysis_code_12 As String '	Sopol_ana_code12	9	No	 	
        '	Analysis_code_13	Sopol_ana_code13	9	No	 	
        Public analysis_code_13 As String '	Sopol_ana_code13	9	No	 	
        '	Analysis_code_14	Sopol_ana_code14	9	No	 	
        Public analysis_code_14 As String '	Sopol_ana_code14	9	No	 	
        ' Analysis_code_15	Sopol_ana_code15	9	No	 	
        Public analysis_code_15 As String '	Sopol_ana_code15	9	No	 	
        '	Analysis_code_16	Sopol_ana_code16	15	No	 	Optional analysis fields.
        Public analysis_code_16 As String '	Sopol_ana_code16	15	No	 	Optional analysis fields.
        '	Analysis_code_17	Sopol_ana_code17	15	No	 	
        Public analysis_code_17 As String '	Sopol_ana_code17	15	No	 	
        '	Analysis_code_18	Sopol_ana_code18	15	No	 	
        Public analysis_code_18 As String '	Sopol_ana_code18	15	No	 	
        '	Analysis_code_19	Sopol_ana_code19	15	No	 	
        Public analysis_code_19 As String '	Sopol_ana_code19	15	No	 	
        ' Analysis_code_20	Sopol_ana_code20	15	No	 	
        Public analysis_code_20 As String '	Sopol_ana_code20	15	No	 	
        '	Date_time_updated	sopol_date_time_updated		Yes	DATETIME	
        Public date_time_updated As Date = #1/1/1900# '	sopol_date_time_updated		Yes	DATETIME	
    End Class

    Private Class returnedValue
        Public urn As String
    End Class

End Class
