''' <summary>
''' Short names for the ledger's type numbers. Names of sales types start with "S" and of
''' purchase types with "P"; the export sorts transactions to customers and suppliers by that.
''' Needs no workspace, so it may be made with Nothing.
''' </summary>
Public Class SageLine50transfuncs
    Private ows As Object

    ''' <summary>
    ''' Audit trail TYPE 1 to 18: five sales types, five purchase types, then bank, cash,
    ''' journal and VAT. BP 11, BR 12, CP 13, CR 14, VP 17 and VR 18 are the numbers
    ''' transactionObj50Class.PostBankPaymentTransaction2 posts.
    ''' </summary>
    Private Shared ReadOnly TypeNames() As String = {"", "SI", "SC", "SR", "SA", "SD", "PI", "PC", "PP", "PA", "PD", "BP", "BR", "CP", "CR", "JD", "JC", "VP", "VR"}

    Public Sub New(ByRef w As Object)
        ows = w
    End Sub

    Public Sub ResetAllCache()
    End Sub

    ''' <summary>
    ''' The name of an audit trail TYPE (HeaderData Type, SplitData TYPE); an unknown number comes
    ''' back as its digits.
    ''' </summary>
    Public Function GetTransTypeName(ByVal TransType As Long) As String
        If TransType > 0 And TransType < TypeNames.Length Then Return TypeNames(TransType)
        Return CStr(TransType)
    End Function

    ''' <summary>
    ''' An invoice's INVOICE_TYPE_CODE (0, 1 invoice; 2, 3 credit note), or with isSalesOrder a
    ''' SOPRecord's ORDER_TYPE (1 quotation, else order).
    ''' </summary>
    Public Function GetTransTypeNameFromTYPE(ByVal TransType As Long, ByVal isSalesOrder As Boolean) As String
        If isSalesOrder Then
            If TransType = 1 Then Return "SQ"
            Return "SO"
        End If
        If TransType = 2 Or TransType = 3 Then Return "SC"
        Return "SI"
    End Function

    ''' <summary>
    ''' Every POPRecord is a purchase order.
    ''' </summary>
    Public Function GetTransTypeNameFromTYPE_PO(ByVal TransType As Long) As String
        Return "PO"
    End Function

    ''' <summary>
    ''' An order's STATUS. 3, 7 and 8 are the states the export counts as no longer outstanding.
    ''' </summary>
    Public Function GetTransTypeNameFromORDER_STATUS(ByVal OrderStatus As Long) As String
        Select Case OrderStatus
            Case 3 : Return "COMPLETE"
            Case 7 : Return "CANCELLED"
            Case 8 : Return "CONVERTED"
            Case Else : Return "OPEN"
        End Select
    End Function
End Class
