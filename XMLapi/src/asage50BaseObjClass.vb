''' <summary>
''' Imports one input row into an accounts record. Import_Static_TopLevel reads the key value, then
''' sends projects to Import_Static_JobsLine and every other import type to
''' Import_Static_AllOtherLine. Both handlers walk the inherited fieldMappingInfo entries whose keys
''' start with mappingPrefix, check coded values through validate, and write present values onto the
''' record; absent values are filled from defaults only when the record is new. importType must be
''' set before the call, because it picks the handler, the key-length limit and the manual per-tag
''' rules. Status is shared throughout: it holds the new-record flag and receives every error and
''' transaction log entry.
''' </summary>
Public Class asage50BaseObjClass
    Inherits FieldClass

    ''' <summary>
    ''' Chooses the path through every import method: Sage50proj goes to the jobs handler and all
    ''' other values go to the general handler. It also selects the key-length limit and the manual
    ''' per-tag rules, so it must be set before Import_Static_TopLevel is called.
    ''' </summary>
    Public importType As zSage50importType

    ''' <summary>
    ''' Only Sage50Cust, Sage50Supp, Sage50prod and Sage50proj get special handling below. The
    ''' remaining values use the general path with no key-length check and no manual per-tag rules.
    ''' </summary>
    Public Enum zSage50importType
        Sage50Cust = 0
        Sage50Supp = 1
        Sage50custDelAdd = 2
        Sage50suppDelAdd = 3
        Sage50TransNom = 4
        Sage50TransAdj = 5
        Sage50Trans = 6
        Sage50proj = 7
        Sage50TransReceipt = 8
        Sage50prod = 9
    End Enum

    ''' <summary>
    ''' Both values go to FieldClass and are set again here; mappingPrefix later decides which
    ''' fieldMappingInfo entries the import loops act on.
    ''' </summary>
    Public Sub New(theEntityName As String, mappingPrefix_ As String)
        MyBase.New(theEntityName, mappingPrefix_)
        EntityName = theEntityName
        mappingPrefix = mappingPrefix_
    End Sub

    ''' <summary>
    ''' Entry point for one row. It returns False without opening any record when no value is found
    ''' under XML_PrimaryKey; otherwise it returns whatever the chosen line handler returns.
    ''' TableName is passed twice, so the handler receives it both as TabelName and as TableName.
    ''' </summary>
    Public Function Import_Static_TopLevel(TableName As String, XML_PrimaryKey As String, Field_PrimaryKey As String, Field_Desc As String,
         oRecord As Object, oFields As Object, UsersAnIndex As Boolean) As Boolean

        setLastPos("Import_Sage50Cust : Initialisation " & EntityName, "x")
        Dim Count_Add As Long = 0
        Dim Count_Update As Long = 0
        Dim Count_Delete As Long = 0
        Dim Count_Error As Long = 0

        windowManager.frmStatusShow("Import Data " & EntityName & " " & acc.getCompanyName())
        windowManager.frmStatusUpdate("Opening Data Connection", "")

        LastErrorPosition2 = "RowGetEOFText "
        Dim EOFColText As String = templateStructure.RowGetEOFText
        Dim PrimaryKeyColText As String = ""

        ' The key is read like any other mapped value: DoesFieldValueNeedUpdating looks for
        ' XML_PrimaryKey in the input, and GetLastValue returns what that call found, so the two
        ' calls must stay in this order.
        If DoesFieldValueNeedUpdating(XML_PrimaryKey, Status, False) = True Then
            PrimaryKeyColText = GetLastValue(False)
        Else
            Status.LogAndRecordErrorMessage("Must Specify an account code in " & XML_PrimaryKey, "")
            Return False
        End If

        ' Projects are written through a project object with its own Load and CreateProject cycle,
        ' so they get a separate handler; every other type uses the record and fields object pair.
        Select Case importType
            Case zSage50importType.Sage50proj
                Return Import_Static_JobsLine(TableName, Field_PrimaryKey, Field_Desc, oRecord, oFields,
                                        TableName, PrimaryKeyColText, EOFColText,
                                        Count_Add, Count_Update, Count_Delete, Count_Error, UsersAnIndex)

            Case Else
                Return Import_Static_AllOtherLine(TableName, Field_PrimaryKey, Field_Desc, oRecord, oFields,
                                        TableName, PrimaryKeyColText, EOFColText,
                                        Count_Add, Count_Update, Count_Delete, Count_Error, UsersAnIndex)


        End Select


    End Function

    ''' <summary>
    ''' Finds or creates the record for PrimaryKeyColText, copies each mapped field onto it, then
    ''' writes it. With UsersAnIndex the key is a numeric record position that must already exist;
    ''' otherwise the key field is searched, and a missing record is added. The result is True only
    ''' when the final write succeeds. Earlier failures jump to exit_dataErrorText, which logs
    ''' dataErrorText and returns False.
    ''' </summary>
    Public Function Import_Static_AllOtherLine(TabelName As String, Field_PrimaryKey As String, Field_Desc As String,
            oRecord As Object, oFields As Object,
            TableName As String, PrimaryKeyColText As String, EOFColText As String,
            ByRef Count_Add As Long, ByRef Count_Update As Long,
            ByRef Count_Delete As Long, ByRef Count_Error As Long, UsersAnIndex As Boolean)

        Dim runningLoc As String = "Import_RecordsUsedALoopRec"
        setLastPos(runningLoc & " : Initialisation Start ", "")
        Dim lastRecnum As Long = 0

        Dim dataErrorText As String = ""
        ' The result starts False, so the Exit Function taken after a failed validation returns
        ' False.
        Import_Static_AllOtherLine = False 'true if ok
        Dim AddingNewRecord = False
        Dim recIsValid As Boolean = False

        Dim DescColText As String = ""
        Dim RecordCount As Double = -1
        Dim transText

        ' Key length limits depend on the type: a 9-character customer or supplier code, or a
        ' 31-character product code, fails before any record is opened. Other types have no limit
        ' here.
        Select Case importType
            Case zSage50importType.Sage50Cust, zSage50importType.Sage50Supp

                If Len(PrimaryKeyColText) > 8 Then
                    dataErrorText = "Account code cannot be over 8 chars long"
                    GoTo exit_dataErrorText
                End If

            Case zSage50importType.Sage50prod

                If Len(PrimaryKeyColText) > 30 Then
                    dataErrorText = "Product code cannot be over 30 chars long"
                    GoTo exit_dataErrorText
                End If

            Case Else

        End Select

        setLastPos(runningLoc & " : Initialisation 1 ", "")
        ' end pre calcs
        If UsersAnIndex Then
            ' Index mode: the key text is converted to a number and used as the record position.
            ' If Read fails there is no such record, and this mode never creates one.
            LastErrorPosition2 = "Get record by id = '" & PrimaryKeyColText & "'"
            If Not oRecord.Read(ConvertStringToDouble(PrimaryKeyColText)) Then
                dataErrorText = "Cannot load record '" & PrimaryKeyColText & "'"
                GoTo exit_dataErrorText
            End If
        Else

            ' Search mode: the key is placed in the key field and Find looks for a match. A hit is
            ' opened for editing; a miss becomes a new record, and its key field is set again
            ' after AddNew.
            oFields.Item(Field_PrimaryKey).Value = PrimaryKeyColText
            If oRecord.Find(False) Then
                If Not oRecord.Edit() Then
                    dataErrorText = "Cannot edit record '" & PrimaryKeyColText & "'"
                    GoTo exit_dataErrorText
                End If
            Else
                If oRecord.AddNew() Then
                    oRecord.Fields.Item(Field_PrimaryKey).Value = PrimaryKeyColText
                    ' The local flag controls default filling in the loop below; the Status flag
                    ' controls the Add or Update wording after the loop.
                    AddingNewRecord = True
                    Status.AddingNewRecord = True
                Else
                    dataErrorText = "Cannot create record in '" & TableName & "'"
                    GoTo exit_dataErrorText
                End If
            End If
        End If


        setLastPos(runningLoc & " : Initialisation Do Tags ", "")


        ' Only mappings whose key starts with this object's mappingPrefix belong to this entity;
        ' the rest of fieldMappingInfo is ignored.
        For Each fieldInfo In fieldMappingInfo
            Dim tag As fieldMappingInfoClass
            If fieldInfo.Key.StartsWith(mappingPrefix) = True Then
                tag = fieldInfo.Value
                ' On a development machine, a mapping flagged STOPcode breaks into the debugger
                ' here.
                If runningOnDevMachine Then
                    If tag.STOPcode Then
                        Stop
                    End If
                End If

                setLastPos(runningLoc & " : get value", "X")
                ' A value present in the input is written. An absent value is only filled from
                ' defaults, and only on a new record, so existing fields are left alone when the
                ' input omits them.
                If DoesFieldValueNeedUpdating(tag.PostransName, Status, False) Then
                    Dim CellValue = GetLastValue(False)

                    Dim doThis As Boolean = False

                    ' Automatic fields are validated when the mapping has a conversion (ConID
                    ' above 0), then written by DataTypeID below. Manual fields are handled case
                    ' by case and mostly written directly, which leaves doThis False.
                    If tag.ProcessManuallyImport = False Then
                        setLastPos(runningLoc & " : process this fieled automatically " & tag.PostransName & " = " & tag.SQLName, "X")
                        Dim cmdID As Long = fieldInfo.Value.TagID

                        If tag.ConID > 0 Then
                            ' A failed validation logs the message and leaves at once with False;
                            ' the loop stops and the record is not written.
                            If validate(fieldInfo.Value, CellValue, dataErrorText) = False Then
                                Status.LogAndRecordErrorMessage(dataErrorText, "")
                                Exit Function
                            End If
                        End If
                        doThis = True
                    Else
                        setLastPos(runningLoc & " : Reading Manualy " & tag.PostransName & " = " & tag.SQLName, "X")
                        If runningOnDevMachine Then
                            If tag.STOPcode Then
                                Stop
                            End If
                        End If

                        Select Case importType
                            Case zSage50importType.Sage50Cust, zSage50importType.Sage50Supp

                                ' Customer and supplier manual tags by TagID: most are stored as
                                ' text, tag 69 goes to the record memo, and any TagID not listed
                                ' is left unwritten.
                                Select Case fieldInfo.Value.TagID
                                    Case 6
                                        oFields.Item(tag.SQLName).Value = CStr(CellValue)
                                    Case 14
                                        'VATC
                                        oFields.Item(tag.SQLName).Value = CStr(CellValue)
                                    Case 69
                                        'short description
                                        oRecord.Memo = CStr(CellValue)
                                    Case 43

                                        ' The input is treated as one-based: 3 is stored as 2,
                                        ' while 0 or a negative number leaves the field unchanged.
                                        Dim indexValue As Long = CellValue
                                        If indexValue > 0 Then
                                            oFields.Item(tag.SQLName).Value = CInt(indexValue - 1)
                                        End If
                                    ' Tag 94 sets BACS to 1 when the value is 1 and to 0
                                    ' otherwise, and also stores the value itself in its own
                                    ' field.
                                    Case 94
                                        ' service item? custom field 6
                                        If CellValue = 1 Then oFields.Item("BACS").Value = CShort(1) Else oFields.Item("BACS").Value = CShort(0)
                                        'set custom field 6=service item
                                        oFields.Item(tag.SQLName).Value = CInt(CellValue)
                                    ' Tag 95 writes BACS only if BACS is not already 1, with -1
                                    ' turned into 1. The final BACS value therefore depends on
                                    ' which of tags 94 and 95 is reached first in
                                    ' fieldMappingInfo.
                                    Case 95

                                        'work out if it is a INV, INV+ACT , LAB , ACT
                                        If oFields.Item("BACS").Value <> 1 Then
                                            If CellValue = -1 Then CellValue = 1
                                            oFields.Item("BACS").Value = CShort(CellValue)
                                        End If

                                    Case 82, 107
                                        'goods code/service code
                                        oFields.Item(tag.SQLName).Value = CStr(CellValue)

                                    Case Else
                                        ' standard column.

                                End Select


                            Case zSage50importType.Sage50prod
                                ' note nominal code is actualy an index into a list.
                                Select Case fieldInfo.Value.TagID
                                    ' For products, tags -9 and 6 fall through to the typed write
                                    ' below, tag 52 fills the memo, and other manual product tags
                                    ' are skipped.
                                    Case -9 ' vat code
                                        doThis = True

                                    Case 52 ' memo
                                        oRecord.Memo = CStr(CellValue)

                                    Case 6 ' company name
                                        doThis = True

                                End Select
                        End Select

                    End If
                    If doThis = True Then


                        Globals.LastErrorPosition2 = tag.SQLName & " = " & CellValue

                        ' In index mode a primary-key field is not written, because the record was
                        ' opened by that key; in search mode the key is written again from the
                        ' mapped value.
                        If UsersAnIndex = False Or tag.SQLPrimaryKey = False Then


                            ' Conversion by DataTypeID: 2 and 10 to date, 3 and 7 to double, 4, 9
                            ' and 11 to boolean, 5 to integer, 6 to string. Type 8 (memo) and any
                            ' other type are not written. A value that cannot be converted, such
                            ' as "abc" for type 3, makes the conversion function throw.
                            Select Case tag.DataTypeID
                                Case 2, 10 ' date
                                    oFields.Item(tag.SQLName).Value = CDate(CellValue)
                                Case 3, 7 ' double
                                    oFields.Item(tag.SQLName).Value = CDbl(CellValue)

                                Case 4, 9, 11  ' matrix or record item colid
                                    oFields.Item(tag.SQLName).Value = CBool(CellValue)

                                Case 6 'string 
                                    oFields.Item(tag.SQLName).Value = CStr(CellValue)
                                Case 8
                                    'memo
                                    'skip
                                Case 5

                                    oFields.Item(tag.SQLName).Value = CInt(CellValue)
                            End Select


                        End If

                        lastRecnum += 1

                    End If
                Else
                    ' Defaults are applied only when the record was added in this call, so an
                    ' update never overwrites a field the input left out.
                    If AddingNewRecord Then
                        If tag.DefaultValue <> "" Then
                            Globals.setLastPos(runningLoc & " : Set default value " & tag.PostransName & " = " & tag.DefaultValue, "X")
                            ' The mapping's own default text is converted by DataTypeID in the
                            ' same way as an input value.
                            Select Case tag.DataTypeID

                                Case 2, 10 ' date
                                    oFields.Item(tag.SQLName).Value = CDate(tag.DefaultValue)
                                Case 3, 7 ' double
                                    oFields.Item(tag.SQLName).Value = CDbl(tag.DefaultValue)
                                Case 4, 9 ' matrix or record item colid
                                    oFields.Item(tag.SQLName).Value = CBool(tag.DefaultValue) ' True / False
                                Case 6 'string 
                                    oFields.Item(tag.SQLName).Value = tag.DefaultValue
                                Case 8
                                    'memo
                                    'skip
                                Case 5
                                    oFields.Item(tag.SQLName).Value = CInt(tag.DefaultValue)
                            End Select

                        Else

                            ' With no default on the mapping, new customers and suppliers take
                            ' company-wide defaults from acc by TagID. For example, tag 60 becomes
                            ' 1 when termsAgreed is True and 0 otherwise. Other import types get
                            ' nothing here.
                            Select Case importType

                                Case zSage50importType.Sage50Cust
                                    Select Case fieldInfo.Value.TagID
                                        Case 15
                                            oFields.Item(tag.SQLName).Value = Globals.acc.customer.defaults.CountryCode
                                        Case 35
                                            oFields.Item(tag.SQLName).Value = Globals.acc.customer.defaults.DiscountPerc

                                        Case 36
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.customer.defaults.DiscountType)
                                        Case 39
                                            oFields.Item(tag.SQLName).Value = Globals.acc.customer.defaults.Nominal
                                        Case 41
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.customer.defaults.TaxCode)
                                        Case 43
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.customer.defaults.Currency)

                                        Case 44
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.customer.defaults.Department)
                                        Case 56
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.customer.defaults.Status)
                                        Case 60
                                            If Globals.acc.customer.defaults.termsAgreed = True Then
                                                oFields.Item(tag.SQLName).Value = 1
                                            Else
                                                oFields.Item(tag.SQLName).Value = 0
                                            End If
                                        Case Else

                                    End Select

                                Case zSage50importType.Sage50Supp
                                    Select Case fieldInfo.Value.TagID
                                        Case 15
                                            oFields.Item(tag.SQLName).Value = Globals.acc.supplier.defaults.CountryCode
                                        Case 35
                                            oFields.Item(tag.SQLName).Value = Globals.acc.supplier.defaults.DiscountPerc

                                        Case 36
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.supplier.defaults.DiscountType)
                                        Case 39
                                            oFields.Item(tag.SQLName).Value = Globals.acc.supplier.defaults.Nominal
                                        Case 41
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.supplier.defaults.TaxCode)
                                        Case 43
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.supplier.defaults.Currency)

                                        Case 44
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.supplier.defaults.Department)
                                        Case 56
                                            oFields.Item(tag.SQLName).Value = CInt(Globals.acc.supplier.defaults.Status)
                                        Case 60
                                            If Globals.acc.supplier.defaults.termsAgreed = True Then
                                                oFields.Item(tag.SQLName).Value = 1
                                            Else
                                                oFields.Item(tag.SQLName).Value = 0
                                            End If
                                        Case Else

                                    End Select

                            End Select
                        End If
                    End If

                End If
            End If
        Next

        ' The log text is "Add" or "Update" followed by the table name and key, e.g. "Update
        ' Customers A001".
        If Status.AddingNewRecord = True Then
            transText = "Add " & TabelName & " " & PrimaryKeyColText
        Else
            transText = "Update " & TabelName & " " & PrimaryKeyColText
        End If
        ' The write matches how the record was opened: Write at the same numeric position in index
        ' mode, or Update after Edit or AddNew in search mode. Only a successful write is recorded
        ' in the transaction log.
        If UsersAnIndex Then
            If Not oRecord.Write(ConvertStringToDouble(PrimaryKeyColText)) Then
                dataErrorText = "The " & TabelName & " could not be written."
            Else
                Status.LogToTransactionLog(transText, True)
                Status.setTransactionInfo(transText)
            End If
        Else
            If Not oRecord.Update() Then
                dataErrorText = "The " & TabelName & " could not be written."
            Else
                Status.LogToTransactionLog(transText, True)
                Status.setTransactionInfo(transText)
            End If
        End If
' Every failure path meets here; a non-empty dataErrorText is logged once and makes the result
' False.
exit_dataErrorText:
        Globals.LastErrorPosition2 = "Done"
        If dataErrorText <> "" Then
            Status.LogAndRecordErrorMessage(dataErrorText, "")
            Import_Static_AllOtherLine = False
        Else
            Import_Static_AllOtherLine = True
        End If

        Return Import_Static_AllOtherLine
    End Function

    ''' <summary>
    ''' Checks a raw cell value against the mapping's conversion rule (ConID) and ConversionList. It
    ''' returns True when the value is acceptable; otherwise it returns False and leaves a message
    ''' in dataErrorText. ConID 1 and 3 look the code up in the accounts lists, 2 checks membership
    ''' in the list, and 6 accepts listed values or blank. Any other ConID returns False with the
    ''' generic message.
    ''' </summary>
    Public Function validate(tag As fieldMappingInfoClass, CellValue As String, ByRef dataErrorText As String) As Boolean
        Dim dTextID As String
        Dim dText As String

        Dim doThis As Boolean = False

        validate = False

        ' extract the link from the infomation.

        CellValue = Tools.Text.ExtractCode(CellValue & ",", False, ",") ' will extract the first bit form "LN , dsfdshfk"
        dText = tag.ConversionList
        ' dTextID is the first item taken from ConversionList; it names the code in the ConID 2
        ' error message.
        dTextID = Tools.Text.ExtractCode(dText, True, ",")
        ' CellValue must be numeric (even text)
        ' TagValue is not needed in this function(for most tags)


        Select Case tag.ConID

            Case 1, 3

                ' ConID 3 is the optional form of 1: a blank value passes without any lookup.
                If tag.ConID = 3 Then
                    If Trim(CellValue) = "" Then
                        If tag.DefaultValue <> "" Then CellValue = tag.DefaultValue
                        Return True
                    End If
                End If

                ' The upper-cased list name picks the accounts collection for the lookup, and each
                ' validator fills dataErrorText itself when it rejects a value. Currency codes are
                ' converted to a number first. BUREAUCODE, CREDITPOSITION and any unlisted name
                ' are accepted without a check.
                Select Case UCase(dText)
                    Case "ASSETCAT" ' 1
                        validate = acc.sundry.assetCat.validate(CellValue, dataErrorText)
                    Case "TAXCODE" ' 6
                        validate = acc.vat.validate(CellValue, dataErrorText)
                    Case "NOMCODE" ' 8
                        validate = acc.gl.validate(CellValue, dataErrorText, SageLine50gl.NominalType.none)
                    ' The same nominal lookup, restricted to bank-type accounts.
                    Case "NOMCODEBANK" ' 8
                        validate = acc.gl.validate(CellValue, dataErrorText, SageLine50gl.NominalType.sdoTypeBank)

                    Case "CURRENCYCODE" ' 10
                        validate = acc.currency.validate(ConvertStringToDouble(CellValue), dataErrorText)
                    Case "DEPTCODE" ' 12
                        validate = acc.sundry.department.validate(CellValue, dataErrorText)


                    Case "PRODCATCODE" ' 29
                        validate = acc.stock.category.validate(CellValue, dataErrorText)

                    Case "PRODCODE" ' 34
                        validate = acc.stock.validate(CellValue, dataErrorText, "", True)

                    Case "COUNTRYCODE" ' 50
                        validate = acc.country.validate(CellValue, dataErrorText)
                    Case "SUPPLIERCODE" ' 53
                        validate = acc.supplier.validate(CellValue, dataErrorText)

                    Case "SUPPLIERCODEONLY" ' 65
                        validate = acc.supplier.validate(CellValue, dataErrorText)

                    Case "CUSTCODE" ' 66
                        validate = acc.customer.validate(CellValue, dataErrorText)
                    Case "PRICELISTCODE" ' 76
                        validate = acc.stock.priceList.validate(CellValue, dataErrorText, SageLine50stockPriceList.priceListType.priceList)

                    Case "SUPPPRICELISTCODE" ' 77
                        validate = acc.stock.priceList.validate(CellValue, dataErrorText, SageLine50stockPriceList.priceListType.supplier)

                    Case "BUREAUCODE" ' 80
                        validate = True
                    Case "CREDITPOSITION" ' 98
                        validate = True
                    Case "STATUSCODE"
                        validate = acc.sundry.acccountStatus.validate(CellValue, dataErrorText)
                    Case "PROJECTCODE"

                    Case "PROJECTCOSTCODE"

                    Case "PROJSTATUS"
                        validate = acc.job.jobStatus.validate(CellValue, dataErrorText)

                    Case "PRICELIST" ' 8
                        validate = acc.stock.priceList.validate(CellValue, dataErrorText, SageLine50stockPriceList.priceListType.priceList)

                    Case Else
                        validate = True
                End Select

            Case 2
                ' A blank value is replaced by the mapping's default before the membership test.
                If Trim(CellValue) = "" Then
                    If tag.DefaultValue <> "" Then CellValue = tag.DefaultValue
                End If

                ' Wrapping both sides in commas makes the test match whole items only: with list
                ' "A,AB", the value "A" matches ",A," but "B" does not match inside "AB". The
                ' second test repeats this for lists written with a space after each comma.
                If InStr("," & tag.ConversionList & ",", "," & CellValue & ",") > 0 Then
                    validate = True
                Else
                    If InStr(", " & tag.ConversionList & ", ", ", " & CellValue & ", ") > 0 Then
                        validate = True
                    Else
                        ' When neither test matches, the message goes on to list the valid codes.
                        dataErrorText = dTextID & " Code is invalid.  Valid codes are "
                        Dim count As Long = 0
                        Dim dText1 As String = tag.ConversionList
                        Dim dText2 As String = ""
                        Dim dNO1 As String = ""
                        ' The list is read in pairs. The first item is dropped; then each pass
                        ' adds one item to the message and drops the next, until an empty item
                        ' ends the loop. For example, "p,q,r,s,t" gives "q, s".
                        dNO1 = Tools.Text.ExtractCode(dText1, True, ",")
                        dText2 = Tools.Text.ExtractCode(dText1, True, ",")
                        dNO1 = Tools.Text.ExtractCode(dText1, True, ",")
                        Do Until dText2 = ""
                            If count > 0 Then
                                dataErrorText = dataErrorText & ", " & dText2
                            Else
                                dataErrorText = dataErrorText & dText2

                            End If
                            count += 1
                            dText2 = Tools.Text.ExtractCode(dText1, True, ",")
                            dNO1 = Tools.Text.ExtractCode(dText1, True, ",")
                        Loop


                    End If
                End If

            Case 6
                If Trim(CellValue) = "" Then
                    If tag.DefaultValue <> "" Then CellValue = tag.DefaultValue
                End If

                ' y/n type values
                If InStr("," & tag.ConversionList & ",", "," & CellValue & ",") > 0 Then
                    ' all is valid if the codes match.
                    validate = True ' not a problem
                Else
                    ' A blank value with no default is accepted; any other unlisted value fails
                    ' with the generic message.
                    If CellValue = "" Then
                        validate = True
                    End If
                End If


        End Select

        ' The generic message is used only when nothing more specific was set, for example by a
        ' lookup validator or by the ConID 2 list.
        If validate = False Then
            If dataErrorText = "" Then


                dataErrorText = "Invalid Code in " & tag.PostransName & " = '" & CellValue & "'" & vbCrLf & vbCrLf & "Desc:" & tag.Description

            End If
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Project version of the line import. It loads the project whose reference is
    ''' PrimaryKeyColText; if Load fails, it starts a new project with that reference. Each mapped
    ''' field is then set by name through acc.job.SetFieldByName, and the project is saved with
    ''' Update. The result is True only when Update succeeds; any failure logs dataErrorText and
    ''' returns False.
    ''' </summary>
    Public Function Import_Static_JobsLine(TabelName As String, Field_PrimaryKey As String, Field_Desc As String,
            oProject As Object, oFields As Object,
            TableName As String, PrimaryKeyColText As String, EOFColText As String,
            ByRef Count_Add As Long, ByRef Count_Update As Long,
            ByRef Count_Delete As Long, ByRef Count_Error As Long, UsersAnIndex As Boolean)

        Dim runningLoc As String = "Import_RecordsUsedALoopRec"
        Dim lastRecnum As Long = 0
        setLastPos(runningLoc & " : Initialisation Start ", "")

        Dim dataErrorText As String = ""
        Import_Static_JobsLine = False 'true if ok
        Dim AddingNewRecord = False
        Dim recIsValid As Boolean = False

        Dim DescColText As String = ""

        Dim RecordCount As Double = -1
        Dim transText

        Select Case importType

            Case zSage50importType.Sage50proj

                ' A project reference over 12 characters is rejected before any load.
                If Len(PrimaryKeyColText) > 12 Then
                    dataErrorText = "Project code cannot be over 12 chars long"
                    GoTo exit_dataErrorText
                End If

            Case Else

        End Select

        setLastPos(runningLoc & " : Initialisation 1 ", "")
        ' end pre calcs
        If Not CBool(oProject.Load(PrimaryKeyColText)) Then
            ' The parameter is passed by value, so replacing oProject here does not change the
            ' caller's variable; the new project lives only in this call.
            oProject = Nothing
            oProject = acc.oWS.CreateProject()
            oProject.Reference = PrimaryKeyColText
            AddingNewRecord = True
            Status.AddingNewRecord = True

        End If


        setLastPos(runningLoc & " : Initialisation Do Tags ", "")


        For Each fieldInfo In fieldMappingInfo
            Dim tag As fieldMappingInfoClass
            If fieldInfo.Key.StartsWith(mappingPrefix) = True Then
                tag = fieldInfo.Value
                If runningOnDevMachine Then
                    If tag.STOPcode Then
                        Stop
                    End If
                End If

                setLastPos(runningLoc & " : get value", "X")
                If DoesFieldValueNeedUpdating(tag.PostransName, Status, False) Then
                    Dim CellValue = GetLastValue(False)

                    Dim doThis As Boolean = False

                    ' Automatic fields are validated first when they carry a conversion; manual
                    ' fields skip validation. Either way the raw value goes to SetFieldByName,
                    ' with no per-type conversion in this method.
                    If tag.ProcessManuallyImport = False Then
                        setLastPos(runningLoc & " : process this fieled automatically " & tag.PostransName & " = " & tag.SQLName, "X")

                        Dim cmdID As Long = fieldInfo.Value.TagID

                        If tag.ConID > 0 Then
                            ' A failed validation logs the message and returns False, so the
                            ' project is not saved.
                            If validate(fieldInfo.Value, CellValue, dataErrorText) = False Then
                                Status.LogAndRecordErrorMessage(dataErrorText, "")
                                Exit Function
                            End If
                        End If
                        doThis = True
                    Else
                        setLastPos(runningLoc & " : Reading Manualy " & tag.PostransName & " = " & tag.SQLName, "X")
                        If runningOnDevMachine Then
                            If tag.STOPcode Then
                                Stop
                            End If
                        End If

                        acc.job.SetFieldByName(oProject, tag.SQLName, CellValue)


                    End If
                    If doThis = True Then

                        acc.job.SetFieldByName(oProject, tag.SQLName, CellValue)

                    End If
                Else
                    ' A new project takes the mapping's default text for each field the input
                    ' lacks; an existing project keeps its current values.
                    If AddingNewRecord Then
                        If tag.DefaultValue <> "" Then
                            If runningOnDevMachine Then
                                If tag.STOPcode Then
                                    Stop
                                End If
                            End If
                            If tag.DefaultValue <> "" Then
                                Globals.setLastPos(runningLoc & " : Set default value " & tag.PostransName & " = " & tag.DefaultValue, "X")
                                acc.job.SetFieldByName(oProject, tag.SQLName, tag.DefaultValue)

                            End If


                        End If


                    End If

                End If
            End If
        Next

        ' The log text is "Add Project" or "Update Project" followed by the reference.
        If Status.AddingNewRecord = True Then
            transText = "Add Project " & PrimaryKeyColText
        Else
            transText = "Update Project " & PrimaryKeyColText
        End If

        ' Update saves both loaded and newly created projects; only a successful save is recorded
        ' in the transaction log.
        If Not oProject.Update() Then
            dataErrorText = "The " & TabelName & " could not be written."
        Else
            Status.LogToTransactionLog(transText, True)
            Status.setTransactionInfo(transText)
        End If
' Every failure path meets here; a non-empty dataErrorText is logged once and makes the result
' False.
exit_dataErrorText:
        Globals.LastErrorPosition2 = "Done"
        If dataErrorText <> "" Then
            Status.LogAndRecordErrorMessage(dataErrorText, "")
            Import_Static_JobsLine = False
        Else
            Import_Static_JobsLine = True
        End If

        Return Import_Static_JobsLine
    End Function

End Class
