Imports System.Xml

''' <summary>
''' Imports one nominal journal: the header's date and reference and one split per line, posted
''' with TransactionPost as a debit (JD) for a positive amount and a credit (JC) for a negative
''' one. Debits and credits must balance.
''' </summary>
Public Class transactionNomObj50Class
    Inherits asage50BaseObjClass

    ''' <summary>
    ''' One journal line after mapping. TLTaxCode and TLDepartment are Objects so that Nothing means
    ''' the sheet gave no value: the posting then uses tax code 9 and leaves the department unset.
    ''' </summary>
    Public Class transLinesObj
        Public RowNumber As Long = 0
        Public TLNomCode As String = ""
        Public TLDetails As String = ""
        Public TLNetAmount As Double = 0
        Public TLTaxCode As Object = Nothing
        Public TLDepartment As Object = Nothing
        Public TLProject As String = ""
        Public TLCostCode As String = ""
    End Class

    Public THDate As Date = Today
    Public THRef As String = ""
    ''' <summary>
    ''' Keyed by the 1-based line number. It is cleared at the start of ImportTransaction and again
    ''' in its Finally, so it holds lines only while one journal is being imported.
    ''' </summary>
    Public transLines As New Dictionary(Of Long, transLinesObj)
    ''' <summary>
    ''' Set only after a successful Update, as "JD" followed by the first split number.
    ''' ImportTransaction then reports it.
    ''' </summary>
    Dim transRef As String = ""

    Public Sub New(ByVal theEntityName As String, ByVal mappingPrefix_ As String)
        MyBase.New(theEntityName, mappingPrefix_)
    End Sub

    ''' <summary>
    ''' True only when the journal posts; errors in header or lines stop the posting.
    ''' </summary>
    Public Function ImportTransaction(ByVal myXmlTextReader As XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean
        Try
            LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"
            ' Per-journal state is reset before any field is read, so lines and flags from the
            ' previous journal cannot carry into this one.
            Status.StopImportDueToConversionError = False
            Status.StartTransaction()
            transLines.Clear()
            Dim ErrorMessage As String = ""

            ' The date defaults to today on every call. An invalid sheet date is logged and today
            ' is kept.
            THDate = Today
            If DoesFieldValueNeedUpdating("THTransDate", Status) Then
                Dim d As Object = GetLastValue()
                If ValidateDate("Journal Date", d) Then THDate = d Else Status.LogAndRecordErrorMessage("THTransDate:'" & GetLastValue() & "' is not a valid date", "")
            End If
            If DoesFieldValueNeedUpdating("THTranRef", Status) Then THRef = GetLastValue()
            Status.setTagsNotRead("Nominal Journal", GetNotReadInTag())

            Dim LineCount As Long = 0
            Dim Total As Double = 0
            For Each item In xmlObj.transactionNomLinesObj.transactionLines
                ' importLine increments LineCount before storing the line under it, so
                ' transLines(LineCount) is the line just added.
                importLine(item.Value, LineCount)
                ' Debits are positive and credits negative, so a balanced journal sums to zero.
                ' For example, lines of 100 and -100 give a Total of 0.
                Total += transLines(LineCount).TLNetAmount
            Next
            ' Clears the line context that importLine set, before the journal-level checks run.
            Status.LineCountIfProcessingLines = 0
            Status.LastFieldNameProcessed = ""

            If LineCount = 0 Then Status.LogAndRecordErrorMessage("A nominal journal needs lines (" & xmlObj.transactionNomLinesObj.entityName & ")", "")
            ' Rounding to 2 places keeps floating-point residue from failing a balanced journal.
            ' For example, 0.1 + 0.2 - 0.3 leaves a tiny non-zero value that rounds to 0.
            If Math.Round(Total, 2) <> 0 Then Status.LogAndRecordErrorMessage("The journal does not balance: debits less credits = " & Format(Total, "0.00"), "")

            LastErrorPosition = EntityName & " : ImportXMLRecord : Final Validation and Save"
            ' Posting is attempted only when nothing has been logged as an error by the header,
            ' any line, or the count and balance checks.
            If Status.ErrorCount = 0 Then
                If WelneNexaction_NOM(ErrorMessage) Then
                    Status.setTransactionInfo("PostedRef:" & transRef)
                    Status.LogAndRecordActivityMessage("Processed Nominal Journal " & transRef & " " & LineCount & " Lines")
                    Return True
                End If
                Status.LogAndRecordErrorMessage(ErrorMessage, "")
                Status.TransactionHasErrorsSoLog()
            End If
        Catch ex As Exception
            ' An exception is logged with the last field processed, and control falls through to
            ' Return False.
            Status.LogAndRecordErrorMessage("Error in " & Status.LastFieldNameProcessed & " ErrorMessage: " & ex.Message, "")
        Finally
            ' Finally runs on every path, including Return True, so the lines object and
            ' transLines are always reset for the next journal.
            xmlObj.transactionNomLinesObj.reset()
            transLines.Clear()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps one XML line into transLines under its 1-based number, logging what does not validate.
    ''' </summary>
    Public Sub importLine(line As transactionNomLinesObjClass, ByRef LineCount As Long)
        ' LineCount is ByRef, so the caller's count advances. A line is numbered and stored even
        ' when its fields fail validation.
        LineCount += 1
        Status.LineCountIfProcessingLines = LineCount
        Dim ErrorMessage As String = ""
        Dim tl As New transLinesObj
        With tl
            .RowNumber = LineCount
            If line.DoesFieldValueNeedUpdating("TLNomCode", Status) Then .TLNomCode = line.GetLastValue()
            ' Runs whether or not TLNomCode was on the sheet, so a line with no nominal code is
            ' still checked.
            If Not acc.gl.validate(.TLNomCode, ErrorMessage) Then Status.LogAndRecordErrorMessage("TLNomCode:'" & .TLNomCode & "' " & ErrorMessage & " in line " & LineCount, "")
            If line.DoesFieldValueNeedUpdating("TLDetails", Status) Then .TLDetails = line.GetLastValue()
            If line.DoesFieldValueNeedUpdating("TLNetAmount", Status) Then .TLNetAmount = line.GetLastValue(True)
            If line.DoesFieldValueNeedUpdating("TLTaxCode", Status) Then
                .TLTaxCode = line.GetLastValue()
                ' A failed check is only logged and the value is still stored. The error count
                ' then blocks the posting.
                If Not acc.vat.validate(CStr(.TLTaxCode), ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in line " & LineCount, "")
            End If
            If line.DoesFieldValueNeedUpdating("TLDepartment", Status) Then
                .TLDepartment = line.GetLastValue()
                If Not acc.sundry.department.validate(CStr(.TLDepartment), ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in line " & LineCount, "")
            End If
            If line.DoesFieldValueNeedUpdating("TLProject", Status) Then
                .TLProject = line.GetLastValue()
                If Not acc.job.validate(.TLProject, ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in line " & LineCount, "")
            End If
            If line.DoesFieldValueNeedUpdating("TLCostCode", Status) Then
                .TLCostCode = line.GetLastValue()
                If Not acc.job.costCodes.validate(.TLCostCode, ErrorMessage) Then Status.LogAndRecordErrorMessage(ErrorMessage & " in line " & LineCount, "")
            End If
        End With
        ' The key cannot repeat within one call, because LineCount only rises and transLines is
        ' cleared first.
        transLines.Add(LineCount, tl)
        Status.setTagsNotRead("Line:" & LineCount, line.GetNotReadInTag())
    End Sub

    ''' <summary>
    ''' Posts the journal as one TransactionPost (TYPE 15 JD, each split 15 JD or 16 JC).
    ''' </summary>
    Public Function WelneNexaction_NOM(ByRef ErrorMessage As String) As Boolean
        LastErrorPosition2 = "WelneNexaction_NormalJournal stage 1"
        ' Late-bound, so the Header and Items members are resolved at run time.
        Dim oPost As Object = acc.oWS.CreateObject("TransactionPost")
        oPost.Header("TYPE").Value = 15
        oPost.Header("DATE").Value = THDate
        oPost.Header("POSTED_DATE").Value = THDate
        oPost.Header("INV_REF").Value = THRef
        For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines
            Dim line As transLinesObj = kvp.Value
            LastErrorPosition2 = "WelneNexaction_NormalJournal line " & line.RowNumber
            ' The header DETAILS comes from the line keyed 1, the first line imported.
            If kvp.Key = 1 Then oPost.Header("DETAILS").Value = line.TLDetails
            Dim oItem As Object = oPost.Items.Add
            ' The sign chooses the split type and the amount is sent unsigned. For example,
            ' -250.004 posts as type 16 with NET_AMOUNT 250.
            oItem.Fields("TYPE").Value = If(line.TLNetAmount < 0, 16, 15)
            oItem.Fields("NOMINAL_CODE").Value = line.TLNomCode
            oItem.Fields("NET_AMOUNT").Value = Math.Round(Math.Abs(line.TLNetAmount), 2)
            oItem.Fields("TAX_AMOUNT").Value = 0.0
            ' Val reads leading digits, so "1" gives 1 and text with no leading digits gives 0.
            oItem.Fields("TAX_CODE").Value = If(IsNothing(line.TLTaxCode), 9, CInt(Val(CStr(line.TLTaxCode))))  ' T9 unless given
            If Not IsNothing(line.TLDepartment) Then oItem.Fields("DEPT_NUMBER").Value = CInt(Val(CStr(line.TLDepartment)))
            oItem.Fields("DATE").Value = THDate
            oItem.Fields("DETAILS").Value = line.TLDetails
            If line.TLProject <> "" Then
                Dim oProject As Object = acc.oWS.CreateProject
                ' The project is attached only if it loads, and a failed load is silent here. The
                ' cost code is considered only when a project was given.
                If oProject.Load(line.TLProject) Then oItem.Project = oProject
                If line.TLCostCode <> "" Then
                    Dim oCostCode As Object = acc.oWS.CreateProjectCostCode
                    If oCostCode.Load(line.TLCostCode) Then oItem.CostCode = oCostCode
                End If
            End If
        Next
        LastErrorPosition2 = "WelneNexaction_NormalJournal Update"
        If Not oPost.Update Then
            ' The failure text comes from the data object's last error.
            ErrorMessage = "Nominal Journal Posting Failed Sage 50 Data Object Error:" & acc.oSDO.LastError.Text
            Return False
        End If
        ' For example, a first split of 5678 gives "JD5678".
        transRef = "JD" & oPost.Header("FIRST_SPLIT").Value
        Return True
    End Function
End Class
