' Posts Sage 50 bank and cash transactions and allocates imported receipts against outstanding
' bills, using ImportTransHeader and the transLines collection for input and acc.oWS to create and
' read records. AllocatePayment first finds a matching outstanding bill through a shared receipts
' matcher, then spreads the receipt amount across that bill's lines. PostBankPaymentTransaction2
' builds one header and one item per transLines entry, then writes the resulting receipt number
' back into ImportTransHeader. AssignJobCosting attaches a project and cost code to an item.
Imports System.Diagnostics
Imports System

Partial Public Class transactionObj50Class
    Inherits XMLapi.asage50BaseObjClass

    ''' <summary>
    ''' Returns False only when no outstanding bill matches; once a bill is found it returns True
    ''' even if some line allocations fail, and that failure is reported only through DataErrorText
    ''' and the activity log.
    ''' </summary>
    Public Function AllocatePayment(oTransactionPostSR As Object, ByRef DataErrorText As String)
        ' The matcher is created once and kept in Globals.Tools, so later calls reuse it along
        ' with the outstanding amounts it holds.
        If IsNothing(Globals.Tools.Sage50receiptsMatcher) Then Globals.Tools.Sage50receiptsMatcher = New Sage50Import_TransReciptsMatcher

        Dim sage50receiptsMatcher As Sage50Import_TransReciptsMatcher = Globals.Tools.Sage50receiptsMatcher

        Dim searchTerm As String = ""
        Dim searchTermEntry As String = ""
        sage50receiptsMatcher.GetOutStandingBillsIfNeedbe(acc.oWS)

        ' A non-empty customer reference is matched with "INVACC"; otherwise the order number is
        ' matched with "ORef". Both searches use a tolerance of "2".
        If Not ImportTransHeader.THCustRef = "" Then
            sage50receiptsMatcher.outStandingTrans.setTolerance("2")
            sage50receiptsMatcher.outStandingTrans.setmatchByValue("INVACC")
            searchTerm = ImportTransHeader.THCustRef
            searchTermEntry = "THCustRef"
        Else
            sage50receiptsMatcher.outStandingTrans.setTolerance("2")
            sage50receiptsMatcher.outStandingTrans.setmatchByValue("ORef")
            searchTerm = ImportTransHeader.THOrderNo
            searchTermEntry = "THOrderNo"
        End If

        ' The lookup also uses the account code and payment amount, so the same reference on
        ' another account or for a different amount may not match.
        Dim ostBillLine As Sage50Import_TransReciptsMatcher.outStandingTransClass.outStandingTransLine = sage50receiptsMatcher.outStandingTrans.findTrans(searchTerm, ImportTransHeader.THAccountCode, ImportTransHeader.THPayAmt)

        If IsNothing(ostBillLine) Then
            DataErrorText = "Cannot match: '" + searchTerm + "' in '" + searchTermEntry + "' to SR" + ImportTransHeader.THPayRecieptNumber + " it outstanding?"
            Status.LogAndRecordActivityMessage(DataErrorText)
            Return False
        End If

        ' The receipt's split number is read from the object passed in before that variable is
        ' reused for a new TransactionPost below.
        Dim SR As Int64 = oTransactionPostSR.Header("FIRST_SPLIT").Value

        Dim TransactionLinesobj
        Dim HeaderDataSR
        HeaderDataSR = acc.oWS.CreateObject("HeaderData")
        ' Reads the matched bill's header record, whose Link gives its transaction lines for the
        ' loop.
        HeaderDataSR.Read(ostBillLine.HeaderRecNo)

        TransactionLinesobj = HeaderDataSR.Link

        'Process each line of the transaction against this DEPOSIT AcCode
        'Step 1 move to the first iten
        TransactionLinesobj.MoveFirst()


        oTransactionPostSR = acc.oWS.CreateObject("TransactionPost")
        Dim tLrecord As Int64 = CInt(TransactionLinesobj.RecordNumber)


        Dim fightingAbalance As Double = ImportTransHeader.THPayAmt
        Dim amount As Double = 0.0
        Dim success As Boolean = True

        Dim allocated As Int64 = 0
        Dim totalAllocated As Double = 0.0
        Dim hasData As Int64 = 0
        ' The invoice number comes from the first line and appears only in the failure message.
        Dim invno As Int64 = TransactionLinesobj.Fields("TRAN_NUMBER").Value

        ' Each line's outstanding value is net plus tax minus paid, rounded to two places. The
        ' line gets the smaller of that and the unallocated balance. For a 150.00 receipt against
        ' lines owing 100.00 and 80.00, the first gets 100.00, the second gets 50.00, and any
        ' later lines get nothing because the balance is then zero.
        Do
            Dim rec As Int64 = CInt(TransactionLinesobj.RecordNumber)
            Dim amt As Double = TransactionLinesobj.Fields("FOREIGN_NET_AMOUNT").Value + TransactionLinesobj.Fields("FOREIGN_TAX_AMOUNT").Value
            Dim paid As Double = TransactionLinesobj.Fields("FOREIGN_AMOUNT_PAID").Value
            Dim outstanding As Double = Math.Round(amt - paid, 2)
            hasData += 1
            If (outstanding > 0.0) Then
                If (fightingAbalance > outstanding) Then
                    amount = outstanding
                Else
                    amount = fightingAbalance
                End If
                If amount > 0.0 Then
                    If oTransactionPostSR.AllocatePayment(rec, CInt(SR), amount, Today) Then
                        allocated += 1
                        totalAllocated += amount
                        fightingAbalance -= amount

                    Else
                        ' A failed allocation does not stop the loop, so later lines are still
                        ' tried.
                        success = False

                    End If
                End If
            End If
        Loop Until Not TransactionLinesobj.MoveNext ' not moved!? then we are done
        If success = True Then
            ' The matcher's cached outstanding amount is reduced only when every attempted
            ' allocation succeeded, which keeps later matches in this run in line with what was
            ' actually posted.
            ostBillLine.OutStandingAmountInCurrency -= totalAllocated
            Status.LogAndRecordActivityMessage("Allocated " + ImportTransHeader.THPayRecieptNumber + " " + totalAllocated.ToString("#,##0.00") + " leaving " + ostBillLine.OutStandingAmountInCurrency.ToString("#,##0.00") + " outstanding.")
        Else
            DataErrorText = " Problem allocating, SR" + ImportTransHeader.THPayRecieptNumber + " -> SI" & invno & " " & allocated & " of " & hasData & " lines allocated. Please resolve manually."
            Status.LogAndRecordActivityMessage(DataErrorText)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the DESCRIPTION of the first entry the transLines enumeration yields, or an empty
    ''' string when transLines has no entries.
    ''' </summary>
    Public Function getTransLinesFirstDescription() As String
        getTransLinesFirstDescription = ""
        For Each kvp As System.Collections.Generic.KeyValuePair(Of Int64, XMLapi.transactionObj50Class.transLinesObj) In transLines
            Return kvp.Value.DESCRIPTION
        Next
    End Function
    Public Function PostBankPaymentTransaction2(ByVal PayMentVAT As Double, ByVal TaxCode As Int64, TransType As String, DescriptionLine As String, ExternalRef As String, NominalCode As String) As Boolean

        LastErrorPosition2 = "PostBankPaymentTransaction stage 1"
        PostBankPaymentTransaction2 = False

        Dim NetAmount As Double = ImportTransHeader.THPayAmt
        Dim TotalVAT As Double = 0.0

        ' Cleared first so that a failed Update leaves no receipt number from an earlier posting.
        ImportTransHeader.THPayRecieptNumber = ""

        Dim Remainder As Double = NetAmount - TotalVAT

        Dim curDate As Date = ImportTransHeader.THTransDate
        LastErrorPosition2 = "PostBankPaymentTransaction stage 10"

        Dim oTransactionPost = acc.oWS.CreateObject("TransactionPost")

        Debug.Print("Ac:" & ImportTransHeader.THAccountCode & " Date:" & curDate & " Type:" & ImportTransHeader.THPayType & " Ref:" & ImportTransHeader.THPayRef)
        Debug.Print("Nom:" + ImportTransHeader.THPayNom)

        LastErrorPosition2 = "PostBankPaymentTransaction stage 20"

        Dim oTransactionPostLine, oTransactionPostSplit
        ' Each two-letter code maps to a fixed header TYPE; any other TransType leaves TYPE unset.
        Select Case TransType
            Case "BP"
                oTransactionPost.Header("TYPE").Value = 11
            Case "BR"
                oTransactionPost.Header("TYPE").Value = 12
            Case "CP"
                oTransactionPost.Header("TYPE").Value = 13
            Case "CR"
                oTransactionPost.Header("TYPE").Value = 14
            Case "VP"
                oTransactionPost.Header("TYPE").Value = 17 'purchase
            Case "VR"
                oTransactionPost.Header("TYPE").Value = 18 'purchase
        End Select


        oTransactionPost.Header("DATE").Value = curDate
        oTransactionPost.Header("POSTED_DATE").Value = curDate


        ' Currency is set only when THCurrancy is above 1, stored one lower, so 3 becomes 2;
        ' otherwise the header keeps its default currency and no rate is set.
        If ImportTransHeader.THCurrancy > 1 Then
            oTransactionPost.Header("CURRENCY").Value = CInt(ImportTransHeader.THCurrancy - 1) 'in range 0 to 179
            oTransactionPost.Header("FOREIGN_RATE").Value = ImportTransHeader.THExchangeRate
        End If

        LastErrorPosition2 = "PostBankPaymentTransaction stage 30"
        oTransactionPost.Header("DETAILS").Value = DescriptionLine
        oTransactionPost.Header("INV_REF").Value = ImportTransHeader.THPayRef

        oTransactionPost.Header("BANK_CODE").Value = ImportTransHeader.THPayNom

        For Each kvp As System.Collections.Generic.KeyValuePair(Of Int64, XMLapi.transactionObj50Class.transLinesObj) In transLines
            With kvp.Value
                oTransactionPostLine = oTransactionPost.Items.Add

                ' Each item copies the header TYPE so the items match the transaction kind chosen
                ' above.
                oTransactionPostLine.Fields("TYPE").Value = oTransactionPost.Header("TYPE").Value
                oTransactionPostLine.Fields("NOMINAL_CODE").Value = .NOMINAL_CODE  ' nomCode


                ' Foreign postings take the tax code from the TaxCode argument, while
                ' home-currency postings use each line's own TAX_CODE. In both cases the net is
                ' the line total less its tax, so 120.00 with 20.00 tax gives 100.00 net.
                If ImportTransHeader.THCurrancy > 1 Then     'try to use foreign as we have a foreign currency
                    oTransactionPostLine.Fields("FOREIGN_NET_AMOUNT").Value = .TLPayAmt - .TAX_AMOUNT      'NET Value - VAT
                    oTransactionPostLine.Fields("FOREIGN_TAX_AMOUNT").Value = .TAX_AMOUNT       'VAT Value
                    oTransactionPostLine.Fields("TAX_CODE").Value = CInt(TaxCode)  ' vatcode
                Else
                    'Use the Net_amount as a default.
                    LastErrorPosition2 = "PostBankPaymentTransaction stage 40"
                    oTransactionPostLine.Fields("TAX_CODE").Value = .TAX_CODE
                    oTransactionPostLine.Fields("NET_AMOUNT").Value = .TLPayAmt - .TAX_AMOUNT   'NET Value - VAT
                    oTransactionPostLine.Fields("TAX_AMOUNT").Value = .TAX_AMOUNT     'VAT Value
                End If

                oTransactionPostLine.Fields("DATE").Value = curDate

                'descrption line alwasy changes effectivbly needed.
                oTransactionPostLine.Fields("DETAILS").Value = CStr(oTransactionPost.Header("DETAILS").Value)     'This should be the same as the Header Item!

                oTransactionPostLine.Fields("INTERNAL_REF").Value = ExternalRef
            End With
        Next

        Dim JCT As Integer = 0
        Dim Split As Integer = 0
        Dim analChainCount As Integer = 0
        Dim count As Integer = 0

        ' On success the receipt number is the type code followed by the first split number, for
        ' example "BP" and 1234 give "BP1234".
        If oTransactionPost.Update Then
            LastErrorPosition2 = "PostBankPaymentTransaction stage 50"
            ImportTransHeader.THPayRecieptNumber = TransType & oTransactionPost.Header("FIRST_SPLIT").Value

            oTransactionPost = Nothing
            oTransactionPostLine = Nothing
            Return True
        Else

            oTransactionPost = Nothing
            oTransactionPostLine = Nothing
            oTransactionPostSplit = Nothing
            LastErrorPosition2 = "PostBankPaymentTransaction DONE"

            Return False
        End If

    End Function

    ''' <summary>
    ''' On Error Resume Next means a failing create, load or assignment is skipped and execution
    ''' carries on. An empty Project does nothing. A cost code is only tried after the project
    ''' loads, and the project is still assigned when the cost code is invalid.
    ''' </summary>
    Public Sub AssignJobCosting(oProject As Object, oProjectCostCode As Object, objItem As Object, Project As String, CostCode As String, LineCount As Long)
        On Error Resume Next


        If Not Project = "" Then
            ' Records the stage reached so that LastErrorPosition2 reflects this line if a later
            ' step goes wrong.
            LastErrorPosition2 = "WelneNexaction Line " & LineCount & " stage 80"
            oProject = acc.oWS.CreateProject
            If oProject.Load(Project) Then
                If Not CostCode = "" Then
                    oProjectCostCode = acc.oWS.CreateProjectCostCode
                    If oProjectCostCode.Load(CostCode) Then
                        objItem.CostCode = oProjectCostCode
                    Else
                        'Sorry Jobcostingcode does not exist
                        Status.LogAndRecordErrorMessage("'" + CostCode + "' Cost Code is invalid", "")
                    End If
                End If
                objItem.Project = oProject
            Else
                'Sorry JobCosting does not exist
                Status.LogAndRecordErrorMessage("'" + Project + "' Project is invalid", "")
            End If
        End If
    End Sub

End Class
