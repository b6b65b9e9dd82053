''' <summary>
''' Holds the outstanding sales invoices of the open company, read from the audit trail
''' (HeaderData) by GetOutStandingBillsIfNeedbe; matching a receipt against them is done by
''' outStandingTrans.findTrans. The desktop twin of Sage200Import_TransReciptsMatcher.
''' </summary>
Public Class Sage50Import_TransReciptsMatcher

    Public outStandingTrans As New outStandingTransClass
    Private readFrom As Object = Nothing
    Private headerCountRead As Long = -1

    ''' <summary>
    ''' Reads the outstanding invoices again when the workspace changed or transactions were
    ''' posted since the last read, so a receipt sees invoices posted earlier in the same run.
    ''' </summary>
    Public Sub GetOutStandingBillsIfNeedbe(oWS As Object)
        Dim oHeader As Object = oWS.CreateObject("HeaderData")
        If oWS Is readFrom And oHeader.Count = headerCountRead Then Return
        readFrom = oWS
        headerCountRead = oHeader.Count
        outStandingTrans.Clear()

        Dim recCount As Long = 0
        If oHeader.MoveFirst() Then
            Do
                With oHeader.Fields
                    ' TYPE 1: sales invoice
                    If .Item("Type").Value = 1 Then
                        Dim ti As New outStandingTransClass.outStandingTransLine
                        ti.OutStandingAmountInCurrency = Math.Round(.Item("Net_Amount").Value + .Item("Tax_Amount").Value - .Item("Amount_Paid").Value, 2)
                        If ti.OutStandingAmountInCurrency > 0 Then
                            ti.HeaderRecNo = oHeader.RecordNumber
                            ti.AcCode = Trim(.Item("ACCOUNT_REF").Value)
                            ti.ref = Trim(.Item("Inv_ref").Value)
                            ti.ref2 = Trim(.Item("ORDER_NUMBER").Value)
                            If IsDate(.Item("DATE_DUE").Value) Then ti.DueDateDate = .Item("DATE_DUE").Value
                            ' Oldest due date first, so a receipt pays the oldest matching invoice.
                            outStandingTrans.addItem(Format(ti.DueDateDate, "yyyyMMdd") & Format(recCount, "0000000000"), ti)
                            recCount += 1
                        End If
                    End If
                End With
            Loop Until Not oHeader.MoveNext
        End If
    End Sub

    ''' <summary>
    ''' The outstanding invoices and the match mode and tolerance findTrans applies to them.
    ''' </summary>
    Public Class outStandingTransClass
        Public Enum matchByValueEnum
            refAcc      ' INVACC: the invoice reference and the account
            ref2Acc     ' ORef: the order number and the account
        End Enum
        ''' <summary>
        ''' Exact needs the outstanding amount to equal the receipt. ExactAndLess also accepts a
        ''' smaller receipt.
        ''' </summary>
        Public Enum matchToleranceEnum
            Exact
            ExactAndLess
        End Enum

        Public matchByValue As matchByValueEnum
        Public matchTolerance As matchToleranceEnum
        Public lineList As New SortedList(Of String, outStandingTransLine)

        ''' <summary>
        ''' "1" Exact or "2" ExactAndLess; any other text returns False and changes nothing.
        ''' </summary>
        Public Function setTolerance(THTolerance As String) As Boolean
            Select Case THTolerance
                Case "1" : matchTolerance = matchToleranceEnum.Exact
                Case "2" : matchTolerance = matchToleranceEnum.ExactAndLess
                Case Else : Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' "INVACC" or "OREF" (any case); any other text returns False and changes nothing.
        ''' </summary>
        Public Function setmatchByValue(t As String) As Boolean
            Select Case UCase(t)
                Case "INVACC" : matchByValue = matchByValueEnum.refAcc
                Case "OREF" : matchByValue = matchByValueEnum.ref2Acc
                Case Else : Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' The first outstanding invoice of AcCode, oldest due first, whose reference (or order
        ''' number) is MatchValue and whose outstanding amount the tolerance accepts; Nothing if none.
        ''' </summary>
        Public Function findTrans(MatchValue As String, AcCode As String, ValueToAllocateInBase As Double) As outStandingTransLine
            If Trim(MatchValue) = "" Then Return Nothing
            For Each item As KeyValuePair(Of String, outStandingTransLine) In lineList
                Dim line As outStandingTransLine = item.Value
                Dim value As String = If(matchByValue = matchByValueEnum.refAcc, line.ref, line.ref2)
                If Math.Round(line.OutStandingAmountInCurrency, 2) > 0 AndAlso
                   String.Compare(value, Trim(MatchValue), True) = 0 AndAlso String.Compare(line.AcCode, Trim(AcCode), True) = 0 Then
                    If matchTolerance = matchToleranceEnum.Exact Then
                        If Math.Round(line.OutStandingAmountInCurrency, 2) = Math.Round(ValueToAllocateInBase, 2) Then Return line
                    Else
                        If Math.Round(line.OutStandingAmountInCurrency, 2) >= Math.Round(ValueToAllocateInBase, 2) Then Return line
                    End If
                End If
            Next
            Return Nothing
        End Function

        Public Class outStandingTransLine
            Public HeaderRecNo As Long = 0      ' the invoice's HeaderData record number
            Public AcCode As String = ""
            Public OutStandingAmountInCurrency As Double = 0.0
            Public ref As String = ""           ' Inv_ref
            Public ref2 As String = ""          ' ORDER_NUMBER
            Public DueDateDate As DateTime = DateSerial(1900, 1, 1)
        End Class

        Public Sub addItem(key As String, rec As outStandingTransLine)
            lineList.Add(key, rec)
        End Sub
        Public Sub Clear()
            lineList.Clear()
        End Sub
    End Class
End Class
