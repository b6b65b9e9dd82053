Imports System.Windows.Forms
Imports System.Collections.Generic
Imports Sage200onlineLib
Imports System.Xml
Public Class transactionAdjObj50Class
    Inherits XMLapi.asage50BaseObjClass

    Public transHeader As transHeaderObj
    Public transLinesAddedCount As Long = 0 'used to count actual number of lines added
    ''' <summary>
    ''' Keyed by the 1-based line number assigned in importLine.
    ''' </summary>
    Public transLines As New Dictionary(Of Long, transLinesObj) '()
    Dim transLinesAdded As New Dictionary(Of Long, transLinesObj)

    'list of document number/dates used to auto increment the doc No 
    Public recurringDates As New Dictionary(Of Long, DateTime) ' Init as array so AddToDateArray always works, first datestamp as a list used to redim date array
    Const MaxNumberOfDates As Integer = 200

    Dim transRef As String = "" ' used to hold posted Ref for tagging and logging messages

    Public Sub initialiseSwitches()
    End Sub
    Public Sub New(ByVal theEntityName As String, ByVal mappingPrefix_ As String)
        MyBase.New(theEntityName, mappingPrefix_)

    End Sub

    ''' <summary>
    ''' One imported movement line. The SktSTD fields hold the stock record's sale price, average
    ''' cost and description, and serve as defaults when the line omits them.
    ''' </summary>
    Public Class transLinesObj
        Public TLProduct As String = ""
        Public TLDetails As String = ""
        Public TLQty As Double = 0
        Public TLCostPrice As Double = 0
        Public TLSalesPrice As Double = 0
        Public SktSTDDetails As String = ""
        Public TLProject As String = ""
        Public TLCostCode As String = ""
        Public TLTransRef As Long = 0
        Public TLTransRefType As Long = 0
        Public TLLocation As String = ""
        Public RowNumber As Long = 0
        'Hash storage fields for Invoice type transactions (AINV, SINV, PINV, CRNT, INVT, SCRE, PCRE, PCRN, ) These get filled in when StockRec read
        Public SktSTDSalePrice As Double = 0
        Public SktSTDCostPrice As Double = 0
    End Class

    ''' <summary>
    ''' Header values shared by all lines of one import. THProject and THCostCode act as defaults
    ''' for lines that do not map their own.
    ''' </summary>
    Public Class transHeaderObj

        Public THAdjTypeString As String = ""
        Public THAdjType As transType = transType.NONE
        ''' <summary>
        ''' Order matters: each member's position is sent to Sage as the movement type when a line
        ''' is posted.
        ''' </summary>
        Public Enum transType
            NONE
            AI
            AO
            GI
            GO
            MI
            MO
            GR
            DI
            ''' <summary>
            ''' "DO" is a Visual Basic keyword, so the member takes a trailing underscore; the input
            ''' text "DO" still maps here.
            ''' </summary>
            DO_ ' DO is reserved
            WO
        End Enum

        Public THDate As Date = Date.MinValue
        Public THRef As String = ""
        Public THProject As String = ""
        Public THCostCode As String = ""
        Public HasJobEntries As Boolean = False
        Public ADJout As Boolean = False

        ''' <summary>
        ''' Maps the two-letter code to a label, sets THAdjType and, for AO, GO, MO, DO and WO, sets
        ''' ADJout. Any other text gives "INVALID" and NONE.
        ''' </summary>
        Public Function GetADJType() As String
            ' include Validation to check fields with a drop down of possible values

            Select Case UCase(THAdjTypeString)
                Case "AI"
                    GetADJType = "Adj IN"
                    THAdjType = transType.AI

                Case "AO"
                    GetADJType = "Adj OUT"
                    THAdjType = transType.AO
                    ADJout = True
                Case "GI"
                    GetADJType = "Goods IN"
                    THAdjType = transType.GI

                Case "GO"
                    GetADJType = "Goods OUT"
                    THAdjType = transType.GO
                    ADJout = True

                Case "MI"
                    GetADJType = "Move IN"
                    THAdjType = transType.MI

                Case "MO"
                    GetADJType = "Move OUT"
                    THAdjType = transType.MO
                    ADJout = True

                Case "GR"
                    GetADJType = "Goods Return"
                    THAdjType = transType.GR

                Case "DI"
                    GetADJType = "Damages IN"
                    THAdjType = transType.DI

                Case "DO"
                    GetADJType = "Damages OUT"
                    THAdjType = transType.DO_
                    ADJout = True

                Case "WO"
                    GetADJType = "Write Off"
                    THAdjType = transType.WO
                    ADJout = True

                Case Else
                    GetADJType = "INVALID"
                    THAdjType = transType.NONE
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Returns True only when every line posts. An invalid type, logged errors, a failed post or an
    ''' exception all give False.
    ''' </summary>
    Public Function ImportTransaction(ByVal myXmlTextReader As XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean
        ' Called only from DataIO function: ImportXMLTransaction
        Const creditAccountSwitch As Boolean = False
        Const journalValueIndex As Integer = 1

        Try
            ' importLine increments this ByRef, so after the read loop it equals the number of
            ' lines read and also supplies the dictionary keys.
            transLinesAddedCount = 0 ' set to 0 each time in case it was not reset due to failure last time
            LastErrorPosition = Me.EntityName & " : ImportXMLRecord : Initialisation of XML file read"

            Dim errorMessage As String = ""
            Dim Narrative As String = ""

            initialiseSwitches()
            Status.StopImportDueToConversionError = False ' Reset so only 1 conversion error per instance of a tran type is logged.
            Status.StartTransaction()

            ' A fresh header per import matters because GetADJType sets ADJout but never clears
            ' it.
            transHeader = New transHeaderObj()

            ' Keys restart at 1 each import, and Dictionary.Add throws on a duplicate key, so
            ' leftover lines must be cleared first.
            transLines.Clear()
            recurringDates.Clear()

            Dim headerMappedOK As Boolean = doHeaderMapping()

            If headerMappedOK Then
                Status.setTagsNotRead("Product Movement", GetNotReadInTag())

                'Read in all lines of transactions
                For Each Item In xmlObj.transactionAdjLinesObj.transactionLines
                    ' Every line is stored even if its product, project or cost code failed
                    ' validation. Only the logged errors record the problem.
                    importLine(Status, Item.Value, transLinesAddedCount)
                Next
                'now actually add the Lines
                Status.LineCountIfProcessingLines = 0
                Status.LastFieldNameProcessed = ""
                '**************************************************************************
                '* All Transaction lines are now in memory. 
                '* Start Final Validation and Save - All errors should be caught here
                '**************************************************************************
                LastErrorPosition = Me.EntityName & " : ImportXMLRecord : Final Validation and Save"
                Status.LineCountIfProcessingLines = 0
                LastErrorPosition2 = "PostAdjTransaction Post transaction"
                Dim ReturnedRef As String = ""
                Dim NegativeStockItemCount As Boolean = False
                Dim PostResult As Boolean = False

                ' Posting is skipped entirely when any error was logged during header or line
                ' mapping.
                If Status.ErrorCount = 0 Then ' OK to post to Sage now
                    'perform transaction
                    PostResult = False
                    Dim NeedToResetConnection As Boolean = False
                    PostResult = WelneNexaction_ADJ(NeedToResetConnection)

                    If PostResult Then
                        'returns true if created OK
                        LastErrorPosition2 = "PostAdjTransaction stage 1020"
                        Status.setTransactionInfo("PostedRef:" & transRef & vbNewLine & ReturnedRef)
                        Status.LogAndRecordActivityMessage("Processed " & transHeader.THAdjTypeString & " Movement " & transLinesAddedCount & " Lines  Ref:" & transRef & " " & ReturnedRef)
                        xmlObj.transactionLinesObj.reset()
                        Return True

                    Else

                        'if function returned false then the TC reported an error.
                        Status.LogAndRecordErrorMessage(errorMessage, "")
                        'now reset all objects involved
                        xmlObj.transactionLinesObj.reset()

                        Status.LogAndRecordActivityMessage("Failed " & Me.EntityName & "  error " & errorMessage)
                        Status.TransactionHasErrorsSoLog()

                        '*** I WANT TO LOG the whole Entity tree so we can then work but the accounting functions have not been instanced yet.
                        Return False
                    End If

                Else
                    'there are errors so log and do not post
                    Return False
                End If
            End If

        Catch ex As Exception
            ' Err.Description carries the same message as ex here, and LastFieldNameProcessed
            ' shows where mapping stopped.
            Dim Msg As String = "Error in " & Status.LastFieldNameProcessed & " ErrorMessage: " & Err.Description
            Status.LogAndRecordErrorMessage(Msg, "")
        Finally
            ' Runs on every exit path, so a failed or aborted import leaves no header or lines
            ' behind for the next call.
            xmlObj.transactionAdjLinesObj.reset()
            transHeader = Nothing
            transLines.Clear()
        End Try

    End Function ' ImportTransaction


    Public Function doHeaderMapping() As Boolean

        doHeaderMapping = True

        Dim ErrorMessage As String = ""

        With transHeader

            If Me.DoesFieldValueNeedUpdating("THAdjType", Status, True) Then .THAdjTypeString = GetLastValue(False) 'no format : TimeOfCall used to read Type. REQUIRED
            ' Called for its side effects of setting THAdjType and ADJout. Matching uses UCase, so
            ' "ai" is accepted; the returned label is not used.
            .GetADJType() 'this may corrects the name and case and correctly sets the type if in error
            If .THAdjType = transHeaderObj.transType.NONE Then
                Status.LogAndRecordErrorMessage("THTransType:Is an Invalid type '" & .THAdjTypeString & "'", "")
                ' Only an unknown type returns False. Date, project and cost code problems are
                ' logged but mapping carries on.
                doHeaderMapping = False
            Else
                'Transaction Level Details
                .THDate = Today() 'Set to default value if not yet set.
                If Me.DoesFieldValueNeedUpdating("THTransDate", Status, False) Then
                    .THDate = GetLastValue(False)
                    'validate and throw error if not ok.
                    If Not ValidateDate("Transaction Date", .THDate) Then Status.LogAndRecordErrorMessage("THTransDate:" & ErrorMessage, "")
                    'could validate to ensure that this is in the valid accounting period. 
                End If

                If Me.DoesFieldValueNeedUpdating("THTranRef", Status, False) Then .THRef = GetLastValue(False)

                'Need to tag status if a new project is being used
                If Me.DoesFieldValueNeedUpdating("THProject", Status, False) Then
                    .THProject = GetLastValue(False)
                    If Not acc.job.validate(.THProject, ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in header ", "")
                End If
                If Me.DoesFieldValueNeedUpdating("THCostCode", Status, False) Then
                    .THCostCode = GetLastValue(False)
                    If Not acc.job.costCodes.validate(.THCostCode, ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in header ", "")
                End If

            End If ' of test if the type is a valid text string

        End With
    End Function

    ''' <summary>
    ''' Maps one XML line into transLines, applying stock and header defaults and logging validation
    ''' errors without stopping.
    ''' </summary>
    Public Function importLine(ByRef Status As StatusClass, ByRef line As XMLapi.transactionAdjLinesObjClass, ByRef LineCount As Long) As Boolean
        'NOTE: pass by Reference all variables that need saving back here
        Const debugMod As Boolean = False
        ' Line numbers are 1-based and become the transLines keys and RowNumber.
        LineCount += 1
        Status.LineCountIfProcessingLines = LineCount

        LastErrorPosition = Me.EntityName & " : ImportXMLRecord : Initialisation of XML file read"


        Status.SetDefaultValuesWhenWrittingFields = True ' this should set undefined and non mapped fields to their default values

        Dim lineAdded As Boolean

        Dim transLine As New transLinesObj()
        Dim ErrorMessage As String = ""
        With transLine
            .RowNumber = LineCount ' move label to here as LineCount set to +1 in test above

            If line.DoesFieldValueNeedUpdating("TLProduct", Status, False) Then
                .TLProduct = line.GetLastValue(False)
                'note we will use last field name checked 
                Dim isValid As Boolean = acc.stock.validate(.TLProduct, ErrorMessage, "", True)
                If isValid Then
                    'check if stock record exists.
                    With acc.stock.rec
                        'need to also add a hash field to store StandardCategoryPrice and Cost Hash codes as fast access for good performance, this field is filled in when the record is read but not updated - ie static data.
                        transLine.SktSTDSalePrice = .SalesPrice 'add hash field 
                        transLine.SktSTDCostPrice = .AvgCost
                        transLine.SktSTDDetails = .Desc
                    End With

                Else
                    Status.LogAndRecordErrorMessage("'" & .TLProduct & "' product is INVALID in line " & LineCount, "")
                End If
            Else
                Status.LogAndRecordErrorMessage("no Stock code in line " & LineCount, "")
            End If

            If line.DoesFieldValueNeedUpdating("TLDetails", Status, False) Then .TLDetails = line.GetLastValue(False)
            If line.DoesFieldValueNeedUpdating("TLQty", Status, False) Then .TLQty = line.GetLastValue(False)


            If line.DoesFieldValueNeedUpdating("TLCostPrice", Status, False) Then
                .TLCostPrice = line.GetLastValue(False)
            Else ' Since field not to be updated used stored default
                ' If the product was missing or invalid, SktSTDCostPrice is still 0, so the cost
                ' price falls back to 0.
                .TLCostPrice = .SktSTDCostPrice
            End If

            If line.DoesFieldValueNeedUpdating("TLSalesPrice", Status, False) Then
                .TLSalesPrice = line.GetLastValue(False)
            Else ' Since field not to be updated used stored default
                .TLSalesPrice = .SktSTDSalePrice
            End If

            If line.DoesFieldValueNeedUpdating("TLTransRef", Status, False) Then .TLTransRef = line.GetLastValue(False)
            If line.DoesFieldValueNeedUpdating("TLTransRefType", Status, False) Then .TLTransRefType = line.GetLastValue(False)

            If line.DoesFieldValueNeedUpdating("TLCostCode", Status, False) Then
                .TLCostCode = line.GetLastValue(False)
            Else ' use header default
                ' A line value replaces the header cost code. Otherwise the header value, possibly
                ' empty, is used.
                .TLCostCode = transHeader.THCostCode
            End If
            If line.DoesFieldValueNeedUpdating("TLProject", Status, False) Then
                .TLProject = line.GetLastValue(False)
            Else ' use header default
                .TLProject = transHeader.THProject
            End If

            'Unclear if a project is needed for denormalised stock sage does not normally allow this to be set in an adjustment.
            ' Validate Project and if wrong then set to unknow ? or leave for user error detection in Sage.
            ErrorMessage = ""
            ' Empty project or cost code is allowed and skips validation.
            If .TLProject <> "" Then If Not acc.job.validate(.TLProject, ErrorMessage) Then Status.LogAndRecordErrorMessage(" '" & .TLProject & "' project is INVALID in line " & LineCount, "")
            If .TLCostCode <> "" Then If Not acc.job.costCodes.validate(.TLCostCode, ErrorMessage) Then Status.LogAndRecordErrorMessage("'" & .TLCostCode & "' cost code is INVALID in line " & LineCount, "")

        End With 'Translines

        'after each line is mapped and ok need to add
        transLines.Add(LineCount, transLine)
        transLine = Nothing ' release variable instance memory
        'here is where the header values set above should also be set
        LastErrorPosition = Me.EntityName & " : ImportXMLRecord : assigning fields to COM Toolkit section 2 "

        'while reading the file XML lines in addCount holds the current line number only.
        ' Only tag one line in addCount sequence so check if start of sequence
        If LineCount = 1 Then Status.setTagsNotRead("Product Movement Line 1", GetNotReadInTag())
        Status.setTagsNotRead("Line:" & LineCount, GetNotReadInTag())


    End Function
    ''' <summary>
    ''' Posts each stored line as a separate stock movement. Returns False if any line fails or an
    ''' exception occurs.
    ''' </summary>
    Public Function WelneNexaction_ADJ(ByRef NeedToResetConnection As Boolean) As Boolean

        LastErrorPosition2 = "WelneNexaction_NormalJournal stage 1"

        WelneNexaction_ADJ = True
        ' Starts at 1 and is only used to label positions in LastErrorPosition2 messages.
        Dim addedTransCount As Long = 1
        Dim hasErrors As Boolean = False

        Const JournalValueIndex = 1

        Dim JournalScreen As Object
        Dim stockAdj As Object
        Try
            For Each Item In transLines
                LastErrorPosition2 = "WelneNexaction stage 10 line " & addedTransCount
                Dim line As transLinesObj = Item.Value()

                ' Each line gets its own StockPost object and its own Update, so lines post one at
                ' a time and a failed line does not undo the lines already posted.
                stockAdj = acc.oWS.CreateObject("StockPost")
                stockAdj.Header("STOCK_CODE").Value = line.TLProduct
                JournalScreen = stockAdj.Items.Add


                Dim lngRef As Long = 0 'default value
                Dim oProject As Object
                Dim oCostCode As Object

                LastErrorPosition2 = "WelneNexaction stage 20 line " & addedTransCount

                JournalScreen.Fields.Item("STOCK_CODE").Value = line.TLProduct
                JournalScreen.Fields.Item("Date").Value = transHeader.THDate
                LastErrorPosition2 = "WelneNexaction stage 30 line " & addedTransCount
                ' The enum's position is written as the movement type, so AI posts 1, DO_ posts 9
                ' and WO posts 10; reordering or inserting members of transType changes what every
                ' import posts.
                JournalScreen.Fields.Item("Type").Value = CByte(transHeader.THAdjType)
                JournalScreen.Fields.Item("Quantity").Value = line.TLQty
                JournalScreen.Fields.Item("COST_PRICE").Value = line.TLCostPrice
                JournalScreen.Fields.Item("SALES_PRICE").Value = line.TLSalesPrice
                JournalScreen.Fields.Item("Reference").Value = transHeader.THRef ' NB was  1 test later
                ' Empty details fall back to the stock record's description captured in
                ' importLine.
                If line.TLDetails <> "" Then
                    JournalScreen.Fields.Item("Details").Value = line.TLDetails
                Else ' Set default in line 
                    JournalScreen.Fields.Item("Details").Value = line.SktSTDDetails
                End If

                LastErrorPosition2 = "WelneNexaction stage 35 line " & addedTransCount
                ' Zero means not supplied. CInt throws on values outside the Int32 range, and the
                ' Catch then stops all remaining lines.
                If line.TLTransRef <> 0 Then JournalScreen.Fields.Item("ISP_REFERENCE").Value = CInt(line.TLTransRef)
                If line.TLTransRefType <> 0 Then JournalScreen.Fields.Item("ARTEFACT_TYPE").Value = CInt(line.TLTransRefType)
                If line.TLLocation <> "" Then stockAdj.Header("LOCATION").Value = line.TLLocation

                LastErrorPosition2 = "WelneNexaction stage 40 line " & addedTransCount
                'Project and Cost code only apply to NC products in Stock Adjustment
                If line.TLProject <> "" Then
                    oProject = acc.oWS.CreateProject

                    If oProject.Load(line.TLProject) Then
                        JournalScreen.Project = oProject
                    Else
                        ' A modal box halts the import until dismissed. The line is still posted,
                        ' without a project.
                        MsgBox("'" & line.TLProject & "' Project is invalid", MsgBoxStyle.Critical, ApplicationName)
                    End If
                End If
                If line.TLCostCode <> "" Then
                    oCostCode = acc.oWS.CreateProjectCostCode

                    If oCostCode.Load(line.TLCostCode) Then
                        JournalScreen.CostCode = oCostCode
                    Else
                        MsgBox("'" & line.TLCostCode & "' Cost Code is invalid", MsgBoxStyle.Critical, ApplicationName)
                    End If
                End If
                LastErrorPosition2 = "WelneNexaction stage 50 line " & addedTransCount
                ' When Update fails, the loop still goes on to post the remaining lines; the
                ' failure is only remembered in hasErrors.
                If stockAdj.Update Then
                    'if success then catch the transaction reference and incremend date
                    transRef = transHeader.THRef
                Else
                    hasErrors = True
                    Dim NegativeStockItemCount As Boolean = False
                    LastErrorPosition2 = "WelneNexaction stage 60 line " & addedTransCount

                    Dim AdditionalInfo = " *** NOTE lines without errors will have been processed "

                    If transHeader.ADJout Then

                        'Check to see if we have enough stock to satisfy this adjustment (if necessary)
                        acc.stock.GetRecord(line.TLProduct, "", True, 0, False)

                        ' This runs only after a failed post on an outward type. For example,
                        ' QtyFree 5 and TLQty 8 give -3, which logs the shortage and suppresses
                        ' the generic Data Objects error below.
                        If acc.stock.rec.QtyFree - line.TLQty < 0 Then
                            Status.LogAndRecordErrorMessage(line.TLProduct & " No free stock, Qty Free=" & acc.stock.rec.QtyFree & AdditionalInfo, "")
                            NegativeStockItemCount = True
                        End If

                    End If
                    If Not NegativeStockItemCount Then
                        Status.LogAndRecordErrorMessage("Transaction Posting Failed Sage 50 Data Object Error:" & acc.oSDO.LastError.Text & AdditionalInfo, "")
                    End If
                End If
                stockAdj = Nothing
                line = Nothing
                addedTransCount += 1
                oProject = Nothing
                oCostCode = Nothing
            Next
            ' Returns False if any single line failed, even though other lines will already have
            ' been posted.
            If hasErrors = True Then
                WelneNexaction_ADJ = False
                Exit Function
            End If

            Return True

        Catch ex As Exception
            ' An exception leaves the loop at once, so lines before it stay posted and lines after
            ' it are never attempted.
            Status.LogAndRecordErrorMessage("Product Movement: Transaction Posting Failed" & vbNewLine & "Sage SDK Error:" & ex.Message & " *** NOTE lines before this error may have been processed", "")
            Return False
        Finally
            JournalScreen = Nothing
            stockAdj = Nothing
        End Try

    End Function

End Class 'transactionADJObj50
