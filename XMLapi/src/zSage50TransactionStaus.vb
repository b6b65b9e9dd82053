''' <summary>
''' What WelneNexaction posted for one transaction.
''' </summary>
Public Class zSage50TransactionStaus
    Public PostedAs As String = ""          ' document posted: InvoicePost, SopPost or PopPost
    Public DocumentNumber As Long = 0       ' its invoice or order number
    Public LedgerUpdated As Boolean = False ' posted to the account's ledger
    Public FirstSplit As Long = 0           ' first split of the first ledger posting
    Public PaymentPosted As Boolean = False
    Public Allocated As Boolean = False     ' the receipt was allocated to an invoice
End Class
