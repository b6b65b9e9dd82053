' Exports accounting master data and transactions to CSV files, one table code at a time, using
' column lists and field mappings read from settings. exportDataForHourAndCode50 writes master
' tables straight away but only records transaction codes in flags. The "doAllStuffAtEnd" code
' then runs the audit-trail, sales invoice, sales order and purchase order exports together.
' Customer and supplier exports record each written account in shared dictionaries, which the
' price and transaction filters later consult, so those exports must run first for the relation
' filters to take effect. Every record passes a criteria function before its CSV line is written.
Imports XMLapi.main
Imports XMLapi.Globals

Public Class exportSage50

    ''' <summary>
    ''' Dictionaries used as sets: only keys matter and every value is Nothing. customerWritten and
    ''' supplierWritten hold account codes written by the customer and supplier exports.
    ''' customerPriceListWritten holds price list references seen during the customer export plus
    ''' codes of written customers that have a price list. They stay filled across calls so later
    ''' price and transaction exports can filter against them.
    ''' </summary>
    Public customerWritten As New Dictionary(Of String, Object)
    Public customerPriceListWritten As New Dictionary(Of String, Object)
    Public supplierWritten As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Progress is logged when the count since the last log exceeds this value, so with 150 the
    ''' first message comes on the 151st written record.
    ''' </summary>
    Const updateUIeveryXrecords As Integer = 150
    ''' <summary>
    ''' Set once a customer or supplier export has run. Only then do transaction exports require
    ''' their account to be in customerWritten or supplierWritten; without this gate an empty
    ''' dictionary would reject every transaction.
    ''' </summary>
    Private weHaveRunCustomerSupplierExport As Boolean = False

    ''' <summary>
    ''' Set by the transaction codes and read when "doAllStuffAtEnd" runs. The Line and Split flags
    ''' decide whether line files are written; the others decide whether a module runs at all.
    ''' </summary>
    Private run_transHist As Boolean = False
    Private run_transHistSplit As Boolean = False
    Private run_transSI As Boolean = False
    Private run_transSILine As Boolean = False
    Private run_transSO As Boolean = False
    Private run_transSOLine As Boolean = False
    Private run_transPO As Boolean = False
    Private run_transPOLine As Boolean = False

    ''' <summary>
    ''' Dispatches one table code. exportNo acts as a pass number: master tables act only on pass 1
    ''' and "productlevel" only on pass 2, while transaction codes set their flag on any pass. The
    ''' summary uses the title of the table currently loaded in export.settings.exporttables, so
    ''' that record must already match codename.
    ''' </summary>
    Sub exportDataForHourAndCode50(exportNo As Long, codename As String, filename As String)
        Dim fileSummaryLine As String = "Exported " & export.settings.exporttables.currentRec.title & " "
        Dim columnsStr As String = export.settings.exporttables.GetColumns()
        ' RemoveEmptyEntries drops blanks, so "A,,B," yields the two columns A and B.
        Dim columnsARR() As String = columnsStr.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

        Dim params As New paramsClass
        params.Columns = columnsStr

        Dim recordsEnding As String = " records "

        Select Case codename
            Case "currency"
                If exportNo = 1 Then
                    Status.LogAndRecordActivityMessage(fileSummaryLine & acc.currency.exportToCSV(filename) & recordsEnding)
                End If

            Case "tax"
                If exportNo = 1 Then
                    Status.LogAndRecordActivityMessage(fileSummaryLine & acc.vat.exportToCSV(filename) & recordsEnding)
                End If

            Case "country"
                If exportNo = 1 Then
                    Status.LogAndRecordActivityMessage(fileSummaryLine & acc.country.exportToCSV(filename) & recordsEnding)
                End If

            Case "nominal"
                If exportNo = 1 Then
                    Status.LogAndRecordActivityMessage(fileSummaryLine & acc.gl.exportToCSV(filename) & recordsEnding)
                End If

            Case "department"
                If exportNo = 1 Then
                    Status.LogAndRecordActivityMessage(fileSummaryLine & acc.sundry.department.exportToCSV(filename) & recordsEnding)
                End If

            ' Clearing both sets starts a fresh customer run; the price list set is refilled
            ' during this export and read later by the "prices" code.
            Case "customer"
                If exportNo = 1 Then
                    customerWritten.Clear()
                    customerPriceListWritten.Clear()

                    ' Loads the mapping set that exportRecordsToCSV resolves column names against;
                    ' each table code loads its own set before exporting.
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50cust", 1, "", "", False)

                    ' For the date option the description shows params.applySinceXdaysToDate,
                    ' which in this fresh params still holds its 1900-01-01 default.
                    recordsEnding = " records " & getCriteriaDesc(params)

                    ' Makes exportRecordsToCSV add every written account to customerWritten and,
                    ' when it has a price list, to customerPriceListWritten.
                    params.addToCustomerLists = True

                    Dim oCust = acc.oWS.CreateObject("SalesRecord")
                    ' The final True puts every scanned customer's PRICE_LIST_REF into
                    ' customerPriceListWritten, whether or not the customer passes the criteria; a
                    ' nonzero DELETED_FLAG excludes a customer from the file.
                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Customer", "ACCOUNT_REF", "NAME", oCust, oCust.Fields, params, "DELETED_FLAG", True) & recordsEnding)
                    oCust = Nothing

                    weHaveRunCustomerSupplierExport = True
                End If

            Case "supplier"
                If exportNo = 1 Then
                    supplierWritten.Clear()

                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50supp", 1, "", "", False)

                    recordsEnding = " records " & getCriteriaDesc(params)

                    params.addToSupplierLists = True

                    Dim oSupp = acc.oWS.CreateObject("PurchaseRecord")
                    ' Fills supplierWritten, the set checked for supplier prices and for purchase
                    ' transactions.
                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Supplier", "ACCOUNT_REF", "NAME", oSupp, oSupp.Fields, params, "DELETED_FLAG", False) & recordsEnding)
                    oSupp = Nothing

                    weHaveRunCustomerSupplierExport = True
                End If

            Case "priceLists"
                If exportNo = 1 Then
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50priceList", 1, "", "", False)

                    Dim oPriceList = acc.oWS.CreateObject("PriceListRecord")
                    ' Price lists are exported with an empty delete field name, so applyCriteria
                    ' skips the deleted check for them.
                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Price List", "REFERENCE", "NAME", oPriceList, oPriceList.Fields, params, "", False) & recordsEnding)
                    oPriceList = Nothing
                End If

            Case "prices"
                If exportNo = 1 Then
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50priceListPrice", 1, "", "", False)

                    Dim oPriceList = acc.oWS.CreateObject("PriceRecord")

                    ' Routes every record through applyCriteriaForPrices, which keeps a price only
                    ' when its EXT_REF is in the set that matches its TYPE.
                    params.mustRelatePriceList = True

                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Price List", "REFERENCE", "STOCK_CODE", oPriceList, oPriceList.Fields, params, "RECORD_DELETED", False) & recordsEnding)
                    oPriceList = Nothing

                    ' Cleared once prices are written, so another price run needs the customer
                    ' export to run again before any price list price can match.
                    customerPriceListWritten.Clear()
                End If

            Case "product"
                If exportNo = 1 Then
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50prod", 1, "", "", False)

                    recordsEnding = " records " & getCriteriaDesc(params)

                    Dim oProd = acc.oWS.CreateObject("StockRecord")
                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Product", "STOCK_CODE", "DESCRIPTION", oProd, oProd.Fields, params, "DELETED_FLAG", False) & recordsEnding)
                    oProd = Nothing
                End If

            ' Same stock records as "product" but on pass 2 and with no delete field, so deleted
            ' items are not excluded here.
            Case "productlevel"
                If exportNo = 2 Then
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50prod", 1, "", "", False)

                    recordsEnding = " records " & getCriteriaDesc(params)

                    Dim oProd = acc.oWS.CreateObject("StockRecord")
                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportRecordsToCSV(filename, columnsARR, "Product", "STOCK_CODE", "DESCRIPTION", oProd, oProd.Fields, params, "", False) & recordsEnding)
                    oProd = Nothing
                End If
            Case "project"
                If exportNo = 1 Then
                    export.fieldMappingInfo.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50proj", 1, "", "", False)

                    ' Projects come as a collection that exportProjectRecordsToCSV enumerates,
                    ' instead of a record walked with MoveFirst and MoveNext.
                    Dim oProjs = acc.oWS.CreateProjects

                    Status.LogAndRecordActivityMessage(fileSummaryLine & exportProjectRecordsToCSV(filename, columnsARR, oProjs, params) & recordsEnding)
                    oProjs = Nothing
                End If

            Case "transHist"
                run_transHist = True
            Case "transHistSplit"
                run_transHistSplit = True

            Case "transSI"
                run_transSI = True
            Case "transSILine"
                run_transSILine = True

            Case "transSO"
                run_transSO = True
            Case "transSOLine"
                run_transSOLine = True

            Case "transPO"
                run_transPO = True
            Case "transPOLine"
                run_transPOLine = True

            ' Runs after the other codes have set their flags; the since-date computed here
            ' reaches every transaction export through params.
            Case "doAllStuffAtEnd"
                If exportNo = 1 Then
                    Try
                        ' An override of 1 means no lower date limit (1900-01-01). A larger
                        ' override counts days back from now, so 30 gives now minus 30 days. With
                        ' no override the general sinceXdays setting is used the same way, and any
                        ' failure falls back to 1999-01-01.
                        If export.overideNumberOfMonthOnNextExport > 0 Then
                            If export.overideNumberOfMonthOnNextExport = 1 Then
                                params.applySinceXdaysToDate = DateSerial(1900, 1, 1)
                            Else
                                params.applySinceXdaysToDate = DateAdd(DateInterval.Day, -export.overideNumberOfMonthOnNextExport, Now)
                            End If
                        Else
                            params.applySinceXdaysToDate = DateAdd(DateInterval.Day, -export.settings.general.sinceXdays, Now)
                        End If
                    Catch ex As Exception
                        params.applySinceXdaysToDate = DateSerial(1999, 1, 1)
                    End Try

                    If run_transHist Then Status.LogAndRecordActivityMessage("Audit Transactions:" & exportTransAuditHistToCSV(params))
                    ' Line codes only ride along: run_transSILine and the others are passed as
                    ' doLines, so a line code selected without its header code writes nothing.
                    If run_transSI Then Status.LogAndRecordActivityMessage("Sales Invoice Module:" & exportSI_SO_PO_Module("Exporting Sales Invoice", params, exportType.transSI, run_transSILine))

                    If run_transSO Then Status.LogAndRecordActivityMessage("Sales Order Module:" & exportSI_SO_PO_Module("Exporting Sales Order", params, exportType.transSO, run_transSOLine))
                    If run_transPO Then Status.LogAndRecordActivityMessage("Purchase Order Module:" & exportSI_SO_PO_Module("Exporting Purchase Order", params, exportType.transPO, run_transPOLine))

                    ' Reset so the override affects only this run.
                    export.overideNumberOfMonthOnNextExport = 0
                End If
        End Select
    End Sub

#Region "export tables to csv"
    ''' <summary>
    ''' Walks a record object from its first record, filters each one through applyCriteria or
    ''' applyCriteriaForPrices, and writes one CSV line per passing record with a cell per entry in
    ''' columnsArr. Returns the count of lines written, which callers append to their summary. The
    ''' loop body runs before MoveNext is first tested, so the record current after MoveFirst is
    ''' always processed.
    ''' </summary>
    Function exportRecordsToCSV(filename As String, columnsArr() As String, TabelName As String, Field_PrimaryKey As String, Field_Desc As String, oRecord As Object, oFields As Object, ByRef params As paramsClass, Optional DeleteFieldName As String = "", Optional AndAddTocustomerPriceListWritten As Boolean = False) As Object
        Dim itemCode As String = ""
        Dim itemDesc As String = ""
        Dim recCount As Long = 0
        Dim recWriteCount As Long = 0

        oRecord.MoveFirst()

        Const addTitles As Boolean = True

        Dim csvExport As New csvExportClass(filename, export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        ' Titles come from the global mapping set, which the caller has just loaded for this
        ' table.
        csvExport.appendTitles(export.fieldMappingInfo.writeColumns(columnsArr))

        Do
            With oFields
                itemDesc = .Item(Field_Desc).Value
                ' itemCode keys the written-sets and applyCriteria, so hidden characters and
                ' padding are stripped to make keys match across exports.
                itemCode = Tools.Text.StripHiddenAndTrim(.Item(Field_PrimaryKey).Value, 0)
            End With

            ' Runs before the criteria, so the price list of a filtered-out customer is still
            ' recorded.
            If AndAddTocustomerPriceListWritten Then
                Dim PRICE_LIST_REF As String = oFields.Item("PRICE_LIST_REF").Value
                If (Not customerPriceListWritten.ContainsKey(PRICE_LIST_REF)) Then customerPriceListWritten.Add(PRICE_LIST_REF, Nothing)
            End If

            '---->> apply criteria
            Dim goAheadAndWriteThisRecord As Boolean = False
            ' For prices the key is EXT_REF, whose meaning depends on TYPE, rather than the
            ' primary key.
            If params.mustRelatePriceList Then
                Dim TYPE As Long = oFields.Item("TYPE").Value
                Dim EXT_REF As String = oFields.Item("EXT_REF").Value

                If applyCriteriaForPrices(params, oFields, EXT_REF, DeleteFieldName, TYPE) Then goAheadAndWriteThisRecord = True
            Else
                If applyCriteria(params, oFields, itemCode, DeleteFieldName) Then goAheadAndWriteThisRecord = True
            End If


            If goAheadAndWriteThisRecord Then
                For Each col As String In columnsArr
                    Select Case col
                        Case "PpPriceList"
                            csvExport.appendLineData(oFields.Item("EXT_REF").Value)
                        Case "PpCalcMethod", "PlType"
                            ' These three TYPE values are the same ones that decide which
                            ' written-set applyCriteriaForPrices checks.
                            Select Case CLng(oFields.Item("TYPE").Value)
                                Case SageLine50stockPriceList.priceListType.priceList '"P" price list 
                                    csvExport.appendLineData("Price List")
                                Case SageLine50stockPriceList.priceListType.custSpecialPrice '"S" scustomer special 
                                    csvExport.appendLineData("Customer Special")
                                Case SageLine50stockPriceList.priceListType.supplier '"U" supplier price 
                                    csvExport.appendLineData("Suplier Price")
                            End Select
                        Case "PpDiscType"
                            Select Case CLng(oFields.Item("DISCOUNT_TYPE").Value)
                                Case 0 '"0" fixed price
                                    csvExport.appendLineData("Fixed Price")
                                Case 1 '"1" standard selling price 
                                    csvExport.appendLineData("STD Sales Price")
                                Case 2 '"2" discout percent
                                    csvExport.appendLineData("Disc%")
                                Case 3 '"3" discount value
                                    csvExport.appendLineData("DiscVal")
                                Case 4 '"4" Markup % on cost
                                    csvExport.appendLineData("Markup%Cost")
                                Case 5 '"5" Markup Value over cost
                                    csvExport.appendLineData("MarkupValCost")
                                Case 6 '"6" Markup % under selling price
                                    csvExport.appendLineData("PrecOnSTDSales%")
                            End Select
                        Case Else
                            ' getMappingByWelneNexName positions currentRecord on the mapping for
                            ' col. Its SQLName names the field to read, and DataTypeID tells the
                            ' CSV writer how to format the value. A column with no mapping, or a
                            ' mapping with no SQLName, gets "N/A" so the row stays aligned with
                            ' the titles.
                            If export.fieldMappingInfo.getMappingByWelneNexName(col) Then
                                Dim kv_val_key As String = export.fieldMappingInfo.currentRecord.SQLName
                                If kv_val_key <> "" Then

                                    '<<<<<<<<<--------------------------get field 
                                    csvExport.appendLineDataWithDatatypeID(oFields.Item(kv_val_key).Value, export.fieldMappingInfo.currentRecord.DataTypeID)
                                    Select Case export.fieldMappingInfo.currentRecord.DataTypeID
                                        Case 2 'text
                                        Case 3 'long
                                    End Select
                                    '>-----------------------------
                                Else
                                    csvExport.appendLineData("N/A")
                                End If
                            Else
                                csvExport.appendLineData("N/A")
                            End If
                    End Select
                Next
                csvExport.finishedLine()

                recWriteCount += 1

                ' Set only by the customer export. An account goes into customerPriceListWritten
                ' under its own code when it has a non-empty PRICE_LIST_REF; that is the key the
                ' audit-trail price check looks up.
                If params.addToCustomerLists Then
                    If (Not customerWritten.ContainsKey(itemCode)) Then customerWritten.Add(itemCode, Nothing)
                    Dim PRICE_LIST_REF As String = oFields.Item("PRICE_LIST_REF").Value
                    If PRICE_LIST_REF <> "" Then
                        If (Not customerPriceListWritten.ContainsKey(itemCode)) Then customerPriceListWritten.Add(itemCode, Nothing)
                    End If

                End If

                If params.addToSupplierLists Then
                    If (Not supplierWritten.ContainsKey(itemCode)) Then supplierWritten.Add(itemCode, Nothing)

                End If

            End If

            recCount += 1
        Loop Until Not oRecord.MoveNext()
        ' Nothing is written until save, after every record has been processed.
        csvExport.save()
        csvExport = Nothing

        Return recWriteCount
    End Function


    ''' <summary>
    ''' For projects the criteria get no key and no delete field, so only the criteria grid can
    ''' exclude a project; applyProjCriteria reads its field by name.
    ''' </summary>
    Function exportProjectRecordsToCSV(filename As String, columnsArr() As String, oProjects As Object, ByRef params As paramsClass) As Long
        Dim itemCode As String = ""
        Dim itemDesc As String = ""
        Dim recCount As Long = 0
        Dim recWriteCount As Long = 0

        Const addTitles As Boolean = True

        Dim csvExport As New csvExportClass(filename, export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        csvExport.appendTitles(export.fieldMappingInfo.writeColumns(columnsArr))

        ' The For Each reassigns oProj, so each pass works on the project handed out by the
        ' collection. Each value is read by name through acc.job.GetFieldByName, using the
        ' mapping's SQL name for the column.
        Dim oProj = acc.oWS.CreateProject

        For Each oProj In oProjects

            If applyProjCriteria(params, oProj) Then
                For Each col As String In columnsArr
                    Dim inst As Boolean = False

                    If export.fieldMappingInfo.getMappingByWelneNexName(col) Then
                        csvExport.appendLineDataWithDatatypeID(acc.job.GetFieldByName(oProj, export.fieldMappingInfo.getSQLNameFromWelneNexName(col), inst), export.fieldMappingInfo.currentRecord.DataTypeID)
                    Else
                        csvExport.appendLineData("N/A")
                    End If
                Next
                csvExport.finishedLine()

                recWriteCount += 1
            End If

            recCount += 1
        Next

        csvExport.save()
        csvExport = Nothing

        Return recWriteCount
    End Function
#End Region

#Region "criteria functions"
    ''' <summary>
    ''' Checks run in order and the first failure rejects: customer set, supplier set, deleted flag,
    ''' then the table's criteria. Only the criteria of export.settings.exporttables.currentRec
    ''' apply, so it must be the table being exported.
    ''' </summary>
    Function applyCriteria(ByRef params As paramsClass, oFields As Object, primaryKeyCode As String, DeleteFieldName As String) As Boolean

        If params.mustRelateToCustomerLists Then
            If Not customerWritten.ContainsKey(primaryKeyCode) Then Return False
        End If

        If params.mustRelateToSupplierLists Then
            If Not supplierWritten.ContainsKey(primaryKeyCode) Then Return False
        End If

        If DeleteFieldName <> "" Then
            If oFields.Item(DeleteFieldName).value <> 0 Then
                Return False        'delete
            End If
        End If

        If IsNothing(export.settings.exporttables.currentRec.criteria) Then
            '----------------------------------->> NO Criteria grid
            Return True
        Else
            ' "X" is tested first, so when both options are set the filter criteria are ignored.
            If export.settings.exporttables.currentRec.Options.Contains("X") Then
                '----------------------------------->> Criteria advanced (date based)  x
                If oFields.Item(params.applySinceXdaysToColumn).value >= params.applySinceXdaysToDate Then
                    Return True
                Else
                    Return False
                End If
            ElseIf export.settings.exporttables.currentRec.Options.Contains("F") Then
                '----------------------------------->> Criteria advanced (filters)         F
                With export.settings.exporttables.currentRec.criteria
                    If .ConField <> "" Then
                        ' ConField is a column name and is mapped to its field name before the
                        ' value is read.
                        Dim fieldValue As String = oFields.Item(export.fieldMappingInfo.getSQLNameFromWelneNexName(.ConField)).value

                        ' Comparisons other than "in" ignore case: "begins with" and ConValue "ab"
                        ' accept "ABC1", since Left("ABC1", 2) is "AB". "in" looks for the value
                        ' wrapped in commas and is case-sensitive, so ",A1,B2," matches "A1" but
                        ' not "A". An unlisted comparison falls through to the final Return False.
                        Select Case .Comparison
                            Case "equal"
                                Return UCase(fieldValue) = UCase(.ConValue)
                            Case "begins with"
                                Return UCase(Left(fieldValue, Len(.ConValue))) = UCase((.ConValue))
                            Case "not equal"
                                Return UCase(fieldValue) <> UCase((.ConValue))
                            Case "in"
                                Return .ConValueList.Contains("," & fieldValue & ",")
                        End Select
                    Else
                        Return True
                    End If
                End With
            Else
                'no options turned on
                Return True
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Builds the text appended to the export summary, following the same option branches as
    ''' applyCriteria.
    ''' </summary>
    Function getCriteriaDesc(ByRef params As paramsClass) As String
        If IsNothing(export.settings.exporttables.currentRec.criteria) Then
            '----------------------------------->> NO Criteria grid
            Return (True)
        Else
            If export.settings.exporttables.currentRec.Options.Contains("X") Then
                '----------------------------------->> Criteria advanced (date based)  x
                Return ("Since " & params.applySinceXdaysToDate & " days")

            ElseIf export.settings.exporttables.currentRec.Options.Contains("F") Then
                '----------------------------------->> Criteria advanced (filters)         F
                With export.settings.exporttables.currentRec.criteria
                    If .ConField <> "" Then
                        ' With ConField "Name" mapped to NAME, comparison "equal" and ConValue
                        ' "acme", this gives " where Name (NAME) equal ACME".
                        Return (" where " & .ConField & " (" & export.fieldMappingInfo.getSQLNameFromWelneNexName(.ConField) & ") " & .Comparison & " " & UCase(.ConValue))
                    Else
                        Return ("")
                    End If
                End With
            Else
                'no options turned on
            End If
        End If
    End Function


    ''' <summary>
    ''' Only the "F" filter is handled here. With criteria present but "F" not set, every project
    ''' passes.
    ''' </summary>
    Function applyProjCriteria(ByRef params As paramsClass, oProject As Object) As Boolean
        If IsNothing(export.settings.exporttables.currentRec.criteria) Then
            '----------------------------------->> NO Criteria grid
            Return (True)
        Else
            If export.settings.exporttables.currentRec.Options.Contains("F") Then
                '----------------------------------->> Criteria advanced (filters)         F
                With export.settings.exporttables.currentRec.criteria
                    Dim inst As Boolean = False
                    Dim fieldValue As String
                    If .ConField <> "" Then
                        ' Read with the same accessor the project export uses for its columns, so
                        ' filter and output see the same value.
                        fieldValue = acc.job.GetFieldByName(oProject, export.fieldMappingInfo.getSQLNameFromWelneNexName(.ConField), inst)
                        Select Case .Comparison
                            Case "equal"
                                Return UCase(fieldValue) = UCase(.ConValue)
                            Case "begins with"
                                Return UCase(Left(fieldValue, Len(.ConValue))) = UCase((.ConValue))
                            Case "not equal"
                                Return UCase(fieldValue) <> UCase((.ConValue))
                            Case "in"
                                Return .ConValueList.Contains("," & fieldValue & ",")
                        End Select
                    Else
                        Return True
                    End If

                End With
            Else
                'no filter turned on
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Decides whether a transaction header is written. The account checks come first, and an
    ''' account that passes the customer check skips the supplier check. A transaction dated before
    ''' params.applySinceXdaysToDate still passes when andAllOutstanding is set and outstanding
    ''' rounds to nonzero. For example, 0.004 rounds to 0 and is rejected, while 0.01 passes.
    ''' </summary>
    Function applyCriteriaToAuditTrial(ByRef params As paramsClass, oHeaderData As Object, ACCOUNT_REF As String, transDate As Date, transTypeTxt As String, outstanding As Double) As Boolean
        Dim passedCustomerCheck As Boolean = False

        If params.mustRelateToCustomerLists Then
            If Not customerWritten.ContainsKey(ACCOUNT_REF) Then Return False
            passedCustomerCheck = True
        End If

        ' ACCOUNT_REF is looked up in customerPriceListWritten, which holds customer codes as well
        ' as price list references.
        If params.mustRelatePriceList Then
            If (Not customerPriceListWritten.ContainsKey(ACCOUNT_REF)) Then Return False
        End If

        If Not passedCustomerCheck Then
            If params.mustRelateToSupplierLists Then
                If Not supplierWritten.ContainsKey(ACCOUNT_REF) Then Return False
            End If
        End If


        '----------------
        If transDate < params.applySinceXdaysToDate Then
            'out of date period, but is it outstanding?
            If export.settings.general.andAllOutstanding Then
                Return (Math.Round(outstanding, 2) <> 0)
            Else
                Return False
            End If
        End If

        Return True


    End Function

    ''' <summary>
    ''' Only TYPE 80, 83 and 85 can pass, and no deleted price. Any other type, or a key not in the
    ''' matching set, ends without a Return and yields False.
    ''' </summary>
    Function applyCriteriaForPrices(ByRef params As paramsClass, oFields As Object, primaryKeyCode As String, DeleteFieldName As String, discType As Long) As Boolean
        ' The deleted test comes first, so a deleted price is dropped whatever its type.
        If DeleteFieldName <> "" AndAlso oFields.Item(DeleteFieldName).value <> 0 Then Return False
        ' primaryKeyCode is the price's EXT_REF. Each type checks a different set: price list
        ' references, customer codes or supplier codes.
        Select Case discType
            Case SageLine50stockPriceList.priceListType.priceList '"P" price list 
                If (customerPriceListWritten.ContainsKey(primaryKeyCode)) Then Return True

            Case SageLine50stockPriceList.priceListType.custSpecialPrice '"S" scustomer special 

                If (customerWritten.ContainsKey(primaryKeyCode)) Then Return True
            Case SageLine50stockPriceList.priceListType.supplier '"U" supplier price 

                If (supplierWritten.ContainsKey(primaryKeyCode)) Then Return True
        End Select
    End Function
#End Region

#Region "export Sales/purchase audit"


    ''' <summary>
    ''' Writes the audit trail: one header line per passing HeaderData record into the TransHist
    ''' file and, when run_transHistSplit is set, its split lines into TransHistLines. Returns the
    ''' count of header lines written, or 0 when either column definition cannot be loaded.
    ''' </summary>
    Function exportTransAuditHistToCSV(ByRef params As paramsClass) As Long
        Dim itemCode As String = ""
        Dim itemDesc As String = ""
        Dim recCount As Long = 0
        Dim recWriteCount As Long = 0
        Dim oHeaderData As Object
        Dim oHeader As Object
        Dim recWriteCountSinceLastUIupdate As Long = 0

        Dim header_mappings As New exportfieldMappingInfoClass
        header_mappings.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50XMLTransHeader", -1, "", "", False)

        Dim lines_mappings As New exportfieldMappingInfoClass
        lines_mappings.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50XMLTransSplit", -1, "", "", False)

        Dim csvTransHist As New csvExportClass(export.getFilename("TransHist"), export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        ' DontDoFile gets the inverse of the run flag, so a file whose code was not selected is
        ' marked off.
        csvTransHist.DontDoFile(Not run_transHist)
        Dim csvTransHistSplit As New csvExportClass(export.getFilename("TransHistLines"), export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        csvTransHistSplit.DontDoFile(Not run_transHistSplit)

        '-----------
        oHeaderData = acc.oWS.CreateObject("HeaderData")
        oHeaderData.MoveFirst()
        '-----------

        Dim sageFunc As New SageLine50transfuncs(Nothing)

        Dim tran_number As String
        Dim transHistColumnsStr As String = ""
        Dim transHistColumnsARR() As String = Nothing
        Dim transHistSplitColumnsArr() As String = Nothing

        ' loadByCode changes the current table in export.settings.exporttables, so afterwards the
        ' current table is the last one loaded here. The columns come from that table and the
        ' titles from the global mapping set.
        If export.settings.exporttables.loadByCode("transHist") Then
            transHistColumnsStr = export.settings.exporttables.GetColumns()
            transHistColumnsARR = transHistColumnsStr.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            csvTransHist.appendTitles(export.fieldMappingInfo.writeColumns(transHistColumnsARR))
        Else
            Globals.Status.LogAndRecordErrorMessage("Could not load XML API Export record:transHist", "")
            Return (0)
        End If

        If export.settings.exporttables.loadByCode("transHistSplit") Then
            transHistColumnsStr = export.settings.exporttables.GetColumns()
            transHistSplitColumnsArr = transHistColumnsStr.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            csvTransHistSplit.appendTitles(export.fieldMappingInfo.writeColumns(transHistSplitColumnsArr))
        Else
            Globals.Status.LogAndRecordErrorMessage("Could not load XML API Export record:transHistSplit", "")
            Return (0)
        End If

        Do
            ' Link gives the splits of the current header, and the first split's TYPE gives the
            ' transaction type name.
            oHeader = oHeaderData.Link
            oHeader.MoveFirst()

            With oHeaderData.Fields

                Dim ACCOUNT_REF As String = .Item("ACCOUNT_REF").Value
                Dim POSTED_DATE As Date = .Item("POSTED_DATE").Value
                Dim Type As Integer = oHeader.Fields.Item("TYPE").Value
                Dim transTypeCode As String = acc.trans.GetTransTypeName(Type)

                ' params is shared by all headers, so the relation flags are cleared and set again
                ' for each transaction. Type names starting "S" need a written customer and "P" a
                ' written supplier, but only once a customer or supplier export has run.
                params.mustRelateToCustomerLists = False
                params.mustRelateToSupplierLists = False

                If weHaveRunCustomerSupplierExport Then
                    If transTypeCode.StartsWith("S") Then params.mustRelateToCustomerLists = True
                    If transTypeCode.StartsWith("P") Then params.mustRelateToSupplierLists = True
                End If

                Dim INVOICE_NO As Long = .Item("ISP_REFERENCE").Value
                Dim formatted_INVOICE_NO As String = transTypeCode & CStr(INVOICE_NO)
                ' A zero reference is written as "N/A" instead of the type name followed by 0.
                If INVOICE_NO = 0 Then formatted_INVOICE_NO = "N/A"

                ' Net plus tax minus paid, rounded to 2 places. For example, 100 + 20 - 120 gives
                ' 0, so transOutstanding writes 0; any other amount writes 1.
                Dim outstanding As Double = acc.functions.roundDp(oHeaderData.Fields.Item("Net_Amount").Value + oHeaderData.Fields.Item("Tax_Amount").Value - oHeaderData.Fields.Item("Amount_Paid").Value, 2)

                If applyCriteriaToAuditTrial(params, oHeaderData, ACCOUNT_REF, POSTED_DATE, transTypeCode, outstanding) Then

                    Dim transHistColumnsOneRec As String = ""

                    ' Called before the header columns because it returns the first split's
                    ' TRAN_NUMBER through transHistColumnsOneRec. The headerUniqueID column uses
                    ' that value, and the split lines carry the same number, so they join to their
                    ' header.
                    exportTransHistLineToCSV(oHeaderData, oHeader, csvTransHistSplit, transHistSplitColumnsArr, formatted_INVOICE_NO, transHistColumnsOneRec, lines_mappings)

                    For Each col As String In transHistColumnsARR
                        Select Case col
                            Case "headerUniqueID"
                                csvTransHist.appendLineData(CLng(transHistColumnsOneRec))
                            Case "transNumber"
                                csvTransHist.appendLineData(formatted_INVOICE_NO)
                            Case "transOutstanding"
                                If outstanding = 0 Then
                                    csvTransHist.appendLineData(0)
                                Else
                                    csvTransHist.appendLineData(1)
                                End If
                            Case "TYPE"
                                csvTransHist.appendLineData(transTypeCode)
                            Case "outstanding"
                                csvTransHist.appendLineData(outstanding)
                            Case "recordNumber"
                                Dim recnum As Long = oHeaderData.RecordNumber
                                csvTransHist.appendLineData(recnum)
                            Case Else
                                If header_mappings.getMappingByWelneNexName(col) Then

                                    csvTransHist.appendLineDataWithDatatypeID(oHeaderData.Fields.Item(header_mappings.currentRecord.SQLName).Value, header_mappings.currentRecord.DataTypeID)

                                Else
                                    csvTransHist.appendLineData("N/A")
                                End If
                        End Select
                    Next
                    csvTransHist.finishedLine()

                    recWriteCount += 1
                    recWriteCountSinceLastUIupdate += 1

                    ' The progress message shows the running count and the posted date of the
                    ' latest written header.
                    If recWriteCountSinceLastUIupdate > updateUIeveryXrecords Then
                        LogToStatus("Exporting Audit Transations:" & recWriteCount & " " & POSTED_DATE, 0)
                        recWriteCountSinceLastUIupdate = 0
                    End If
                End If

                recCount += 1
            End With
        Loop Until Not oHeaderData.MoveNext()

        csvTransHist.save()

        ' The lines file is saved only when the split export was requested.
        If run_transHistSplit Then
            csvTransHistSplit.save()
        End If

        csvTransHist = Nothing
        csvTransHistSplit = Nothing
        oHeaderData = Nothing

        header_mappings = Nothing
        lines_mappings = Nothing

        Return recWriteCount
    End Function

    ''' <summary>
    ''' Returns through tran_number the TRAN_NUMBER of the first split, then, only when
    ''' run_transHistSplit is set, writes one line per split. oSplitData is replaced by a fresh Link
    ''' from the header, so the value passed in is not used. Exceptions are caught and ignored,
    ''' which ends this header's lines without stopping the caller's loop.
    ''' </summary>
    Function exportTransHistLineToCSV(oHeaderData As Object, oSplitData As Object, csvTransHistLines As csvExportClass, transHistSplitColumnsArr() As String, InvNo As String, ByRef tran_number As String, transHistLinesMappings As exportfieldMappingInfoClass) As Long
        Try
            Dim recWriteCount As Long = 0
            Dim itemDesc As String = ""

            oSplitData = oHeaderData.Link
            oSplitData.MoveFirst()

            ' Read before the run flag is checked, so the header always gets its ID even when no
            ' split file is written.
            tran_number = oSplitData.Fields.Item("TRAN_NUMBER").Value


            If Not run_transHistSplit Then Return (0)

            Do
                With oSplitData.Fields

                    For Each col As String In transHistSplitColumnsArr
                        Select Case col
                            Case "uniqueID"
                                csvTransHistLines.appendLineData(CLng(oSplitData.Fields.Item("TRAN_NUMBER").Value))
                            Case "headerUniqueID"
                                csvTransHistLines.appendLineData(CLng(tran_number))
                            Case "invoiceNumber"
                                csvTransHistLines.appendLineData(InvNo)
                            Case "costCodeID"
                            Case "costCodeDesc"
                            Case "projectID"
                            Case Else
                                If transHistLinesMappings.getMappingByWelneNexName(col) Then
                                    csvTransHistLines.appendLineDataWithDatatypeID(oSplitData.Fields.Item(transHistLinesMappings.currentRecord.SQLName).Value, transHistLinesMappings.currentRecord.DataTypeID)
                                Else
                                    csvTransHistLines.appendLineData("N/A")
                                End If
                        End Select
                    Next
                    csvTransHistLines.finishedLine()
                End With
            Loop Until Not oSplitData.MoveNext()

        Catch
        End Try

    End Function
#End Region


    Public Enum exportType
        transSI
        transSO
        transPO
    End Enum

    ''' <summary>
    ''' Exports sales invoices, sales orders or purchase orders. exportType picks the mapping
    ''' recordset ID, file codes, record object names and the field names for date, type, number and
    ''' status. The header and line loops are the same for all three. Returns the count of headers
    ''' written, or 0 when a column definition cannot be loaded.
    ''' </summary>
    Function exportSI_SO_PO_Module(Title As String, ByRef params As paramsClass, exportType As exportType, doLines As Boolean) As Long
        Dim itemCode As String = ""
        Dim itemDesc As String = ""
        Dim recCount As Long = 0
        Dim recWriteCount As Long = 0
        Dim oHeaderData As Object
        Dim oHeader As Object
        Dim recWriteCountSinceLastUIupdate As Long = 0

        Dim recordsetID As Long = 0

        Dim FilenameHeader As String = ""
        Dim FilenameLines As String = ""

        Dim HeaderExport As String = ""

        Dim Line_SQLTable As String = ""
        Dim Line_Item As String = ""

        Dim key_DATE As String = ""
        Dim key_TYPE As String = ""
        Dim key_NUM As String = ""
        Dim key_STATUS As String = ""

        Dim doPorder As Boolean = False
        Dim doSorder As Boolean = False
        Select Case exportType
            Case exportType.transSI
                recordsetID = 1
                FilenameHeader = "transSI"
                FilenameLines = "transSILine"
                HeaderExport = "InvoiceRecord"
                Line_Item = "InvoiceItem"
                key_DATE = "INVOICE_DATE"
                key_TYPE = "INVOICE_TYPE_CODE"
                key_NUM = "INVOICE_NUMBER"
                key_STATUS = "STATUS"
            Case exportType.transSO
                recordsetID = 2
                FilenameHeader = "transSO"
                FilenameLines = "transSOLine"
                HeaderExport = "SOPRecord"
                Line_Item = "SOPItem"
                key_DATE = "ORDER_DATE"
                key_TYPE = "ORDER_TYPE"
                key_NUM = "ORDER_NUMBER"
                key_STATUS = "STATUS"

                doSorder = True
            Case exportType.transPO
                recordsetID = 3
                FilenameHeader = "transPO"
                FilenameLines = "transPOLine"
                HeaderExport = "POPRecord"
                Line_Item = "POPItem"
                key_DATE = "ORDER_DATE"
                key_TYPE = "ORDER_TYPE"
                key_NUM = "ORDER_NUMBER"
                key_STATUS = "STATUS"

                doPorder = True
        End Select

        Dim header_mappings As New exportfieldMappingInfoClass
        header_mappings.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50XMLHeader", recordsetID, "", "", False)

        Dim lines_mappings As New exportfieldMappingInfoClass
        lines_mappings.ReadInSettingsFromAccessDB(DBConnectionString, "Sage50XMLLine", recordsetID, "", "", False)

        Dim csvTrans As New csvExportClass(export.getFilename(FilenameHeader), export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        Dim csvTransLine As New csvExportClass(export.getFilename(FilenameLines), export.settings.general.exportFormat_dp, export.settings.general.exportFormat_True, export.settings.general.exportFormat_False, export.settings.general.exportFormat_Date)
        csvTransLine.DontDoFile(Not doLines)

        '-----------
        oHeaderData = acc.oWS.CreateObject(HeaderExport)
        ' As in exportRecordsToCSV, the loop processes the current header before MoveNext is
        ' tested.
        oHeaderData.MoveFirst()
        '-----------

        Dim sageFunc As New SageLine50transfuncs(Nothing)

        Dim transHistColumnsStr As String = ""
        Dim transHistColumnsARR() As String = Nothing
        Dim transHistLineColumnsARR() As String = Nothing

        If export.settings.exporttables.loadByCode(FilenameHeader) Then
            transHistColumnsStr = export.settings.exporttables.GetColumns()
            transHistColumnsARR = transHistColumnsStr.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            csvTrans.appendTitles(export.fieldMappingInfo.writeColumns(transHistColumnsARR))
        Else
            Globals.Status.LogAndRecordErrorMessage("Could not load XML API Export record:" & FilenameHeader, "")
            Return (0)
        End If

        If export.settings.exporttables.loadByCode(FilenameLines) Then
            transHistColumnsStr = export.settings.exporttables.GetColumns()
            transHistLineColumnsARR = transHistColumnsStr.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            csvTransLine.appendTitles(export.fieldMappingInfo.writeColumns(transHistLineColumnsARR))
        Else
            Globals.Status.LogAndRecordErrorMessage("Could not load XML API Export record:" & FilenameLines, "")
            Return (0)
        End If

        Do
            oHeader = oHeaderData.Link
            oHeader.MoveFirst()

            With oHeaderData.Fields

                Dim ACCOUNT_REF As String = .Item("ACCOUNT_REF").Value

                'transactional doc printed 
                Dim TransDate As Date = .Item(key_DATE).Value

                'Typec Code, not good enough-- need to workout I or C
                Dim Type As Integer = .Item(key_TYPE).Value

                Dim ordStatus As Integer = .Item(key_STATUS).Value
                Dim transTypeCode As String = ""

                ' Purchase orders use their own type lookup; for invoices and sales orders,
                ' doSorder tells the shared lookup which one it is. Order status is translated
                ' separately for the ordStatus column.
                If doPorder Then
                    transTypeCode = acc.trans.GetTransTypeNameFromTYPE_PO(Type)
                Else
                    transTypeCode = acc.trans.GetTransTypeNameFromTYPE(Type, doSorder)
                End If

                Dim ord_transTypeCode As String = acc.trans.GetTransTypeNameFromORDER_STATUS(ordStatus)

                params.mustRelateToCustomerLists = False
                params.mustRelateToSupplierLists = False

                If weHaveRunCustomerSupplierExport Then
                    If transTypeCode.StartsWith("S") Then params.mustRelateToCustomerLists = True
                    If transTypeCode.StartsWith("P") Then params.mustRelateToSupplierLists = True
                End If


                Dim INVOICE_NO As Long = .Item(key_NUM).Value

                Dim formatted_column_invoice_num As String = transTypeCode & CStr(INVOICE_NO)
                If INVOICE_NO = 0 Then formatted_column_invoice_num = "N/A"
                ' Here outstanding is a flag that starts at 1. It becomes 0 for a posted invoice
                ' (POSTED_CODE > 0), a sales order with status 3, 7 or 8, or a purchase order with
                ' status 3 or 7 or already posted. applyCriteriaToAuditTrial lets documents older
                ' than the since-date through only while it is 1 and andAllOutstanding is set.
                Dim outstanding As Double = 1

                'invoice outstanding only

                Dim CODE As Long = 0
                Select Case exportType
                    Case exportType.transSI
                        CODE = .Item("POSTED_CODE").Value
                        If CODE > 0 Then outstanding = 0

                    Case exportType.transSO
                        'Order
                        If ordStatus = 3 Or ordStatus = 7 Or ordStatus = 8 Then outstanding = 0

                    Case exportType.transPO
                        If ordStatus = 3 Or ordStatus = 7 Then
                            outstanding = 0
                        Else
                            CODE = .Item("POSTED_CODE").Value
                            If CODE > 0 Then outstanding = 0
                        End If
                End Select


                If applyCriteriaToAuditTrial(params, oHeaderData, ACCOUNT_REF, TransDate, transTypeCode, outstanding) Then
                    Dim transHistColumnsOneRec As String = ""

                    ' The header's record number is both its headerUniqueID column and the key
                    ' written on each of its lines.
                    Dim headerUniqueID As Long = oHeaderData.RecordNumber

                    For Each col As String In transHistColumnsARR
                        Select Case col
                            Case "transType"
                                csvTrans.appendLineData(transTypeCode)
                            Case "ordStatus"
                                csvTrans.appendLineData(ord_transTypeCode)
                            Case "headerUniqueID"
                                csvTrans.appendLineData(headerUniqueID)
                            Case "transNumber"
                                csvTrans.appendLineData(formatted_column_invoice_num)
                            Case "transOutstanding"
                                If outstanding = 0 Then
                                    csvTrans.appendLineData(0)
                                Else
                                    csvTrans.appendLineData(1)
                                End If
                            Case Else
                                If header_mappings.getMappingByWelneNexName(col) Then
                                    csvTrans.appendLineDataWithDatatypeID(oHeaderData.Fields.Item(header_mappings.currentRecord.SQLName).Value, header_mappings.currentRecord.DataTypeID)
                                Else
                                    csvTrans.appendLineData("N/A")
                                End If
                        End Select
                    Next

                    csvTrans.finishedLine()

                    Dim HeaderCSVrow As String = ""

                    ' Lines are written straight after their header, so the lines file is grouped
                    ' by header in header order.
                    If doLines Then exportSI_SO_PO_Module_LineToCSV(oHeaderData, oHeader, csvTransLine, transHistLineColumnsARR, formatted_column_invoice_num, headerUniqueID, lines_mappings)

                    recWriteCount += 1
                    recWriteCountSinceLastUIupdate += 1

                    If recWriteCountSinceLastUIupdate > updateUIeveryXrecords Then
                        LogToStatus(Title & ":" & recWriteCount & " " & TransDate, 0)
                        recWriteCountSinceLastUIupdate = 0
                    End If
                End If

                recCount += 1
            End With
        Loop Until Not oHeaderData.MoveNext()

        csvTrans.save()
        If doLines Then
            csvTransLine.save()
        End If

        csvTrans = Nothing
        csvTransLine = Nothing
        oHeaderData = Nothing

        header_mappings = Nothing
        lines_mappings = Nothing

        Return recWriteCount
    End Function


    ''' <summary>
    ''' Writes one line per linked item of the header; uniqueID is the item's record number and
    ''' headerUniqueID comes from the caller. The passed oLineData is replaced by the header's Link.
    ''' Exceptions are swallowed, so one failing header does not stop the export.
    ''' </summary>
    Function exportSI_SO_PO_Module_LineToCSV(oHeaderData As Object, oLineData As Object, csvTransHistLines As csvExportClass, transHistSplitColumnsArr() As String, InvNo As String, headerUniqueID As Long, transHistLinesMappings As exportfieldMappingInfoClass) As Long

        Try
            Dim recWriteCount As Long = 0
            Dim itemDesc As String = ""

            oLineData = oHeaderData.Link
            oLineData.MoveFirst()
            Do
                With oLineData.Fields

                    For Each col As String In transHistSplitColumnsArr
                        Select Case col
                            Case "uniqueID"
                                csvTransHistLines.appendLineData(CLng(oLineData.RecordNumber))
                            Case "headerUniqueID"
                                csvTransHistLines.appendLineData(headerUniqueID)
                            Case Else
                                If transHistLinesMappings.getMappingByWelneNexName(col) Then
                                    csvTransHistLines.appendLineDataWithDatatypeID(oLineData.Fields.Item(transHistLinesMappings.currentRecord.SQLName).Value, transHistLinesMappings.currentRecord.DataTypeID)
                                Else
                                    csvTransHistLines.appendLineData("N/A")
                                End If
                        End Select
                    Next
                    csvTransHistLines.finishedLine()
                End With
            Loop Until Not oLineData.MoveNext()

        Catch
        End Try

    End Function


    ''' <summary>
    ''' Options for one export run. The addTo flags make exportRecordsToCSV fill the written-sets,
    ''' and the mustRelate flags make the criteria functions require a match in them.
    ''' applySinceXdaysToDate is the lower date bound; its 1900-01-01 default excludes nothing by
    ''' date. applySinceXdaysToColumn names the field that applyCriteria's "X" option compares
    ''' against it.
    ''' </summary>
    Public Class paramsClass
        Public applySinceXdaysToColumn As String = ""
        Public Columns As String = ""
        Public applySinceXdaysToDate As Date = DateSerial(1900, 1, 1)

        Public addToCustomerLists As Boolean = False
        Public addToSupplierLists As Boolean = False
        Public mustRelateToCustomerLists As Boolean = False
        Public mustRelateToSupplierLists As Boolean = False

        Public mustRelatePriceList As Boolean = False
    End Class

End Class
