''' <summary>
''' Collects receipt lines for one import batch in the public transLines dictionary, each entry a
''' transLinesObj keyed by a Long. StartTransaction clears both last-reference fields and swaps in
''' an empty dictionary, so it should run before each new batch is built.
''' </summary>
Public Class Sage200Import_TransReceipts
    Public Sub New()

    End Sub
    Dim SW_displaySummary As Boolean = False

    Public Class transLinesObj
        Public TLRef As String
        Public TLPayment As Double
        Public SP_INTERNAL_REF As String
        Public TLPaymentDate As Date
        Public TLAcCode As String
        Public TLMatch As String
        Public TLProject As String
        Public SP_DETAILS As String
        Public SP_TAX_CODE As String
        Public SP_TAX_AMOUNT As Double
        Public SP_NOMINAL_CODE As String
        Public RowNumber As Integer

        Public TLCurrencyCode As String
        Public TLExchangeRate As Double
        Public SLPostedCustomerTranID As Long
        Public CurrencyID As Long
        Public allocateAmount As Double

        ''' <summary>
        ''' Every field gets a defined start value: strings are empty, numbers are zero and the date
        ''' is the current time. SP_TAX_CODE starts at "9" rather than empty, so a line whose tax
        ''' code is never set still carries "9".
        ''' </summary>
        Public Sub New()
            TLRef = ""
            TLPayment = 0
            SP_INTERNAL_REF = ""
            TLPaymentDate = Now()
            TLAcCode = ""
            TLMatch = ""
            TLProject = ""
            SP_DETAILS = ""
            SP_TAX_CODE = "9"
            SP_TAX_AMOUNT = 0
            SP_NOMINAL_CODE = ""
            RowNumber = 0
            TLCurrencyCode = ""
            TLExchangeRate = 0
            SLPostedCustomerTranID = 0
            CurrencyID = 0
            allocateAmount = 0
        End Sub
    End Class

    Public transLines As New Dictionary(Of Long, transLinesObj)
    Private transFunctions As New zTransactionFunctions()
    Private transLineCount As Long = 0

    Dim Last_TLRcRef As String = ""
    Dim Last_TLRcRef2 As String = ""

    Public Sub StartTransaction()
        Last_TLRcRef = ""
        Last_TLRcRef2 = ""

        ' A new dictionary is assigned rather than the old one cleared. Any caller still holding
        ' the previous reference keeps the old lines, and transLines itself starts empty.
        transLines = Nothing
        transLines = New Dictionary(Of Long, transLinesObj)
    End Sub

End Class
