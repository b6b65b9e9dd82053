''' <summary>
''' Loads the outstanding sales-ledger documents into an in-memory sorted list, for one customer or
''' for all, and then finds the document a receipt should be allocated against. GetOutStandingBills
''' must run first. It empties outStandingTrans, reads the unsettled transactions, caches the
''' customer details whenever the customer changes, and adds one line per document under a key that
''' sorts by customer name prefix and then due date. The nested outStandingTransClass holds the
''' match mode and tolerance, which setmatchByValue and setTolerance set. Its findTrans walks the
''' list in key order and returns the first line that fits, and GetAllDataToString renders the list
''' as quoted comma-separated text.
''' </summary>
Public Class Sage200Import_TransReciptsMatcher

    ''' <summary>
    ''' Shared result of GetOutStandingBills, which findTrans and GetAllDataToString both read, so
    ''' it must be filled before any matching is done.
    ''' </summary>
    Public outStandingTrans As New outStandingTransClass

    ''' <summary>
    ''' if AccountCode = "" then all customers are read into outStandingTrans
    ''' if AccountCode is a customer account then only that acocunt is read
    ''' </summary>
    ''' <param name="AccountCode"></param>
    ''' <returns>true if successful - false if error reading data</returns>
    ''' <remarks></remarks>
    Function GetOutStandingBills(Optional AccountCode As String = "") As Boolean
        ' Emptying the list first means a reload replaces earlier results instead of adding to
        ' them, and Clear also stamps dateLastRead.
        outStandingTrans.Clear()

        Dim userFieldName As String = ""
        Dim cp As Int64 = 0
        Dim custName As String = ""
        Dim custRef As String = ""
        Dim curCode As String = ""
        Dim curID As Int64 = 0
        Dim custDBKey As Int64 = 0
        Dim leKey As Int64 = 0
        Dim recCount As Int64 = 0


        Dim firstLine As Boolean = False
        Dim GrossDocValue As Double = 0
        ' Enquiry view over posted sales-ledger transactions; the filters added below shape its
        ' query before the For Each enumerates it.
        Dim outTran As New Sage.Accounting.SalesLedger.Views.TransactionEnquiryViews


        ' Keeps only transactions whose full settlement date is empty, meaning documents not yet
        ' fully settled.
        Dim f3 As New Sage.ObjectStore.Filter
        f3.Name = "FullSettlementDate"
        f3.FilterOperator = Sage.Common.Data.FilterOperator.Equal
        f3.Value = Nothing
        outTran.Query.Filters.Add(f3)

        ' With no account code every customer is read; otherwise the code is turned into the
        ' customer's database ID and used as a second filter.
        If AccountCode <> "" Then

            Dim f4 As New Sage.ObjectStore.Filter
            f4.Name = "SLCustomerAccountID"
            f4.FilterOperator = Sage.Common.Data.FilterOperator.Equal
            f4.Value = acc.curDB.customer.getIDByCode(AccountCode)
            outTran.Query.Filters.Add(f4)
        End If

        For Each item As Sage.Accounting.SalesLedger.Views.TransactionEnquiryView In outTran

            ' Skips lines with nothing outstanding and entry types 0 to 3, which the Select Case
            ' below names Deleted, Reciept, Payment and Not Used, so only invoices, credit notes
            ' and their O/B forms go on.
            If item.DocumentOutstandingValue <> 0 And item.EntryType > 3 Then

                ' Customer name, reference and currency are looked up only when the customer ID
                ' differs from the previous item, so consecutive items of one customer reuse the
                ' cached values; custDBKey starting at 0 forces a lookup on the first item with a
                ' non-zero ID.
                If item.CustomerID <> custDBKey Then
                    If acc.curDB.customer.GetRecordDbKey(item.CustomerID) Then
                        With acc.curDB.customer.rec
                            custName = .Reference & ", " & .Name
                            custRef = .Reference
                            ' The currency code and ID come from the customer record rather than
                            ' the transaction, so every line of one customer carries that
                            ' customer's currency.
                            curCode = acc.curDB.currency.GetCodeByID(.SYSCurrencyID)
                            curID = .SYSCurrencyID
                            GrossDocValue = item.DocumentGrossValue
                            firstLine = False
                        End With
                    End If
                    custDBKey = item.CustomerID
                End If

                If Not firstLine Then

                    Dim ti As New outStandingTransClass.outStandingTransLine
                    ' The key decides the sort order: the first six characters of the
                    ' reference-and-name text, then the due date as yyyyMMdd so string order
                    ' equals date order, then the running count. For example, custName "AB1, Acme
                    ' Ltd" with recCount 7 gives "AB1, A" followed by the eight date digits and
                    ' "7". Within one customer, earlier due dates therefore come first, which
                    ' findTrans relies on.
                    Dim key As String = Left(custName, 6) & Format(item.DueDate, "yyyyMMdd") & recCount
                    ti.AcCodeAndNAme = custName
                    ti.AcCode = custRef

                    ti.DocumentGrossValue = item.DocumentGrossValue

                    ti.CurrencyCode = curCode
                    ti.CurrencyID = curID
                    ti.DocumentToBaseCurrencyRate = item.DocumentToBaseCurrencyRate

                    ti.DueDateDate = item.DueDate
                    ' Outstanding value in the document's currency; findTrans compares the receipt
                    ' amount against this field.
                    ti.OutStandingAmountInCurrency = item.DocumentOutstandingValue
                    ti.ref = item.InstrumentNo
                    ti.ref2 = item.SecondReferenceNo
                    ti.TransDate = item.InstrumentDate
                    ti.URN = item.URN
                    ' Database key of the posted transaction, kept on the line and written out in
                    ' the CSV dump.
                    ti.SLPostedCustomerTranID = item.SLPostedCustomerTranDbKey
                    If userFieldName <> "" Then
                        LastErrorPosition2 = "Reading user field '" & userFieldName & "' in table SLPostedCustomerTran"
                        ti.userDef = item.Fields(userFieldName).Value
                    End If

                    Dim typeStr As String

                    ' Turns the numeric entry type into readable text for the line and the CSV;
                    ' after the filter above, only 4 to 7 or unlisted values above 7 reach here,
                    ' and the latter become N/A.
                    Select Case item.EntryType
                        Case 0 : typeStr = "Deleted"
                        Case 1 : typeStr = "Reciept"
                        Case 2 : typeStr = "Payment"
                        Case 3 : typeStr = "Not Used"
                        Case 4 : typeStr = "Invoice"
                        Case 5 : typeStr = "Credit Note"
                        Case 6 : typeStr = "O/B Invoice"
                        Case 7 : typeStr = "O/B Credit Note"
                        Case Else
                            typeStr = "N/A"
                    End Select
                    ti.EntryType = typeStr
                    'https://www.sagetraininghelp.co.uk/Training/SageStepByStepGuides/field4722_1(291).aspx
                    If userFieldName <> "" Then
                        LastErrorPosition2 = "Trying to read user defines '" & userFieldName & "' in table SLPostedCustomerTran"
                        ti.userDef = item.Fields(userFieldName).ToString
                    End If
                    ' addItem uses SortedList.Add, which throws on a repeated key; recCount rises
                    ' after each add, which keeps every key distinct.
                    outStandingTrans.addItem(key, ti)
                    recCount += 1
                End If

                ' cp counts qualifying items, so every 50th one refreshes the status window with
                ' the stored-line count and checks for a user stop. Stopping leaves only the lines
                ' read so far in the list.
                cp += 1
                If cp = 50 Then
                    cp = 0
                    windowManager.frmStatusUpdate("Outstanding Transactions " & recCount, "")
                    If windowManager.frmStatusIsStop() Then Exit For
                End If
            End If
        Next

        ' On a development machine the loaded list is also written to a text file through
        ' GetAllDataToString.
        If runningOnDevMachine Then
            Tools.file.WriteTextToFile("C: \out.txt", outStandingTrans.GetAllDataToString(), -1, -1)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Holds the loaded lines together with the matching rules; matchByValue and matchTolerance
    ''' start as URN and Exact, the first members of their enums, until the setters change them.
    ''' </summary>
    Public Class outStandingTransClass
        Public Enum matchByValueEnum
            URN
            ref
            ref2
            userDef
            OldestValueOnAccount
            refAcc
            ref2Acc
            userDefAcc
        End Enum

        Public Enum matchToleranceEnum
            Exact
            ExactAndLess
        End Enum

        ''' <summary>
        ''' Reset to the current time by Clear, so it records when the list was last reloaded.
        ''' </summary>
        Public dateLastRead As DateTime = DateSerial(1900, 1, 1)
        Public matchByValue As matchByValueEnum
        Public matchTolerance As matchToleranceEnum

        Public matchByTHUserDefName As String = ""
        Public matchByValueStr As String = ""
        Public matchByToleranceStr As String = ""
        Public bankAccountCode_List As String = ""
        Public NomainlCodeIfNoCashBook_List As String = ""
        Public CurrencyIDFilter_List As String = ""

        ''' <summary>
        ''' Lines keyed by the string built in GetOutStandingBills; iteration follows key order,
        ''' which decides which line findTrans returns first.
        ''' </summary>
        Public lineList As New Generic.SortedList(Of String, outStandingTransLine)

        ''' <summary>
        ''' Maps code "1" to Exact and "2" to ExactAndLess along with a display label; any other
        ''' code returns False and leaves the previous tolerance and label unchanged.
        ''' </summary>
        Public Function setTolerance(THTolerance As String) As Boolean
            Select Case THTolerance
                Case "1"
                    matchTolerance = matchToleranceEnum.Exact
                    matchByToleranceStr = "Exact"
                    Return True
                Case "2"
                    matchTolerance = matchToleranceEnum.ExactAndLess
                    matchByToleranceStr = "Exact And Anything less"
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Maps a mode code to matchByValue and its display label; an unknown code returns False
        ''' and the current mode and label stay as they were.
        ''' </summary>
        Public Function setmatchByValue(t As String) As Boolean
            Select Case t
                ' MANUAL maps to URN matching, so the receipt must carry the exact URN of the
                ' transaction.
                Case "MANUAL"
                    matchByValue = matchByValueEnum.URN
                    matchByValueStr = "URN (Manual allocation)"
                    Return True
                Case "VALUE"
                    matchByValue = matchByValueEnum.OldestValueOnAccount
                    matchByValueStr = "Account Oldest Matching Value"
                    Return True
                Case "REF"
                    matchByValue = matchByValueEnum.ref
                    matchByValueStr = "Reference"
                    Return True
                Case "REF2"
                    matchByValue = matchByValueEnum.ref2
                    matchByValueStr = "Reference2"
                    Return True
                Case "USER"
                    matchByValue = matchByValueEnum.userDef
                    matchByValueStr = "User Defined"
                    Return True
                Case "REFACC"
                    matchByValue = matchByValueEnum.refAcc
                    matchByValueStr = "Reference and Account Code"
                    Return True
                Case "REF2ACC"
                    matchByValue = matchByValueEnum.ref2Acc
                    matchByValueStr = "Reference2 and Account Code"
                    Return True
                Case "USERACC"
                    matchByValue = matchByValueEnum.userDefAcc
                    matchByValueStr = "User Defined and Account Code"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Returns the first line in key order whose match field fits MatchValue and whose
        ''' outstanding amount fits ValueToAllocateInBase under the current tolerance, or Nothing.
        ''' The amount is compared directly with OutStandingAmountInCurrency, with no rate applied.
        ''' </summary>
        Public Function findTrans(MatchValue As String, AcCode As String, ValueToAllocateInBase As Double) As outStandingTransLine
            Dim ret As outStandingTransLine = Nothing
            ' An empty match value never matches in any mode, so Nothing is returned before
            ' scanning.
            If MatchValue = "" Then Return Nothing
            ' Alternative form of the match value from formatDocNo; the ref, ref2 and userDef
            ' modes accept either form, while the URN and account-only modes use MatchValue as
            ' given.
            Dim MatchValueNoZ As String = acc.curDB.transaction.formatDocNo(MatchValue)
            For Each item As Generic.KeyValuePair(Of String, outStandingTransLine) In lineList
                Dim line As outStandingTransLine = item.Value

                ' Lines whose outstanding amount rounds to zero or below, such as 0.004 or a
                ' negative credit-note balance, are never candidates.
                If Math.Round(line.OutStandingAmountInCurrency, 2) > 0 Then
                    Select Case matchByValue
                        Case matchByValueEnum.URN
                            ' Exact needs the outstanding amount to equal the receipt;
                            ' ExactAndLess also accepts a smaller receipt, so 60.00 against 100.00
                            ' matches but 120.00 does not.
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If line.URN = MatchValue And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If
                                Case matchToleranceEnum.ExactAndLess
                                    If line.URN = MatchValue And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If
                            End Select


                        ' Matches on account and amount alone; because keys sort by name prefix
                        ' and then due date, the first hit is that customer's earliest-due
                        ' qualifying line.
                        Case matchByValueEnum.OldestValueOnAccount
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    ' When AcCode is empty, the match value itself is taken as the
                                    ' account code.
                                    If AcCode <> "" Then
                                        If line.AcCode = AcCode And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                            ret = item.Value
                                            Exit For
                                        End If
                                    Else
                                        If line.AcCode = MatchValue And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                            ret = item.Value
                                            Exit For
                                        End If

                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If AcCode <> "" Then
                                        If line.AcCode = AcCode And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                            ret = item.Value
                                            Exit For
                                        End If

                                    Else
                                        If line.AcCode = MatchValue And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                            ret = item.Value
                                            Exit For
                                        End If
                                    End If

                            End Select

                        ' Reference mode compares InstrumentNo, stored as ref, against either form
                        ' of the match value across all customers; if several lines share a
                        ' reference, the first one in key order wins.
                        Case matchByValueEnum.ref
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.ref = MatchValue Or line.ref = MatchValueNoZ) And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If (line.ref = MatchValue Or line.ref = MatchValueNoZ) And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                            End Select

                        Case matchByValueEnum.ref2
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.ref2 = MatchValue Or line.ref2 = MatchValueNoZ) And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If (line.ref2 = MatchValue Or line.ref2 = MatchValueNoZ) And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                            End Select

                        Case matchByValueEnum.userDef
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.userDef = MatchValue Or line.userDef = MatchValueNoZ) And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    ' Same test as the Exact branch, with >= in place of =, split
                                    ' into two nested Ifs.
                                    If (line.userDef = MatchValue Or line.userDef = MatchValueNoZ) Then
                                        If line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                            ret = item.Value
                                            Exit For
                                        End If
                                    End If

                            End Select

                        ' The Acc modes add an account-code check so equal references on different
                        ' customers cannot collide; an empty AcCode then matches only lines whose
                        ' account code is also empty.
                        Case matchByValueEnum.refAcc
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.ref = MatchValue Or line.ref = MatchValueNoZ) And line.AcCode = AcCode And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If (line.ref = MatchValue Or line.ref = MatchValueNoZ) And line.AcCode = AcCode And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                            End Select

                        Case matchByValueEnum.ref2Acc
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.ref2 = MatchValue Or line.ref2 = MatchValueNoZ) And line.AcCode = AcCode And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If (line.ref2 = MatchValue Or line.ref2 = MatchValueNoZ) And line.AcCode = AcCode And line.OutStandingAmountInCurrency >= ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                            End Select

                        Case matchByValueEnum.userDefAcc
                            Select Case matchTolerance
                                Case matchToleranceEnum.Exact
                                    If (line.userDef = MatchValue Or line.userDef = MatchValueNoZ) And line.AcCode = AcCode And line.OutStandingAmountInCurrency = ValueToAllocateInBase Then
                                        ret = item.Value
                                        Exit For
                                    End If

                                Case matchToleranceEnum.ExactAndLess
                                    If (line.userDef = MatchValue Or line.userDef = MatchValueNoZ) Then
                                        If line.OutStandingAmountInCurrency >= ValueToAllocateInBase And line.AcCode = AcCode Then
                                            ret = item.Value
                                            Exit For
                                        End If
                                    End If

                            End Select


                    End Select
                End If
            Next
            Return ret
        End Function
        Public Function formatNoWithLeadingZero()


        End Function

        ''' <summary>
        ''' One outstanding document as copied from the enquiry view; AcCode is the customer
        ''' reference used for account matching, and AcCodeAndNAme is the reference-and-name text
        ''' written in the CSV.
        ''' </summary>
        Public Class outStandingTransLine
            Public EntryType As String = ""
            Public AcCodeAndNAme As String = ""
            Public AcCode As String = ""
            Public OutStandingAmountInCurrency As Double = 0.0
            Public DocumentToBaseCurrencyRate As Double = 0.0
            Public DocumentGrossValue As Double = 0.0
            Public ref As String = ""
            Public ref2 As String = ""
            Public URN As String = ""
            Public userDef As String = ""

            Public TransDate As DateTime = DateSerial(1900, 1, 1)
            Public DueDateDate As DateTime = DateSerial(1900, 1, 1)

            Public CurrencyCode As String = ""
            Public CurrencyID As Int64 = 0
            Public SLPostedCustomerTranID As Int64 = 0
        End Class

        ''' <summary>
        ''' Builds quoted, comma-separated text with a header row and one row per line in key order;
        ''' the AcCode column carries AcCodeAndNAme, and Out holds the outstanding amount in
        ''' document currency.
        ''' </summary>
        Public Function GetAllDataToString() As String
            Dim ret As New Text.StringBuilder
            ret.AppendLine("""EntryType"",""SLPostedCustomerTranID"",""URN"",""AcCode"",""Out"",""Date"",""Due Date"",""Ref"",""Ref2"",""userDef"",""CurrencyCode"",""DocumentToBaseCurrencyRate""")
            For Each kvp As KeyValuePair(Of String, outStandingTransLine) In lineList
                Dim oTL As outStandingTransLine = kvp.Value
                ret.AppendLine("""" & oTL.EntryType & """,""" & oTL.SLPostedCustomerTranID & """,""" & oTL.URN & """,""" & oTL.AcCodeAndNAme & """,""" & oTL.OutStandingAmountInCurrency & """,""" & oTL.TransDate & """,""" & oTL.DueDateDate & """,""" & oTL.ref & """,""" & oTL.ref2 & """,""" & oTL.userDef & """,""" & oTL.CurrencyCode & """,""" & oTL.DocumentToBaseCurrencyRate & """")
            Next
            Return ret.ToString
        End Function
        ''' <summary>
        ''' SortedList.Add throws on an existing key, so callers must supply unique keys.
        ''' </summary>
        Public Sub addItem(key As String, rec As outStandingTransLine)
            lineList.Add(key, rec)
        End Sub
        Public Sub Clear()
            dateLastRead = Now
            lineList.Clear()
        End Sub
    End Class
End Class
