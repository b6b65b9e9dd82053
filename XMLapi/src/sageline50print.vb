''' <summary>
''' Holds the choices and the parameter object a caller fills in to preview, print, export or email
''' a sales order, invoice, quote or purchase order. Sage50PrintParams carries the document, output,
''' printer and email settings, and its parser lets the requested action come from text.
''' </summary>
Public Class SageLine50Print
    ''' <summary>
    ''' The explicit values 0 to 3 are the integers stored or passed for a document type, so
    ''' renumbering changes their meaning.
    ''' </summary>
    Public Enum printType
        SalesOrder = 0
        SalesInvoice = 1
        SalesQuote = 2
        PurchaseOrder = 3
    End Enum
    ''' <summary>
    ''' These values are implicit, from preview = 0 to email = 4, so reordering them changes the
    ''' integer each name stands for.
    ''' </summary>
    Public Enum printFunction
        preview
        print
        pdf
        csv
        email
    End Enum
    Public Enum emailMethod
        smtp
        mapi
    End Enum
    ''' <summary>
    ''' These values are explicit and not consecutive, so keep each number as written when adding or
    ''' moving entries.
    ''' </summary>
    Public Enum layoutFilterType
        all = 0
        Remittance = 1
        Invoice = 6
        SalesOrder = 7
        PurchaseOrder = 8
        DispatchNote = 10
        Cheque = 96
        Remittance2 = 98
    End Enum
    Public UseRemoteServer As Boolean = True
    Public Class Sage50PrintParams
        Public printFunction As printFunction
        Public ty As printType
        Public ref As String
        Public reportFilename As String = ""
        Public reportLayoutName As String = ""
        Public exportFilename As String = ""
        Public LocalWokingDirectory As String = ""
        Public WindowName As String = ""
        Public PrinterName As String = ""
        ''' <summary>
        ''' Defaults to a single copy when the caller sets nothing.
        ''' </summary>
        Public noCopiesToPrint As Long = 1

        Public CheckEmailFlg As Boolean = False
        Public CheckPrintFlg As Boolean = False
        ''' <summary>
        ''' Email goes by MAPI unless the caller picks SMTP.
        ''' </summary>
        Public emailMethod As emailMethod = emailMethod.mapi
        Public emailTo As String = ""
        Public emailSubject As String = ""
        Public emailBody As String = ""
        Public emailAttachments As String = ""
        Public emailToaCC As String = ""
        Public emailOfferOthers As String = ""
        ''' <summary>
        ''' Matching ignores case through UCase, so "pdf" and "PDF" both give printFunction.pdf. Any
        ''' text that matches none of the five cases falls back to preview rather than raising an
        ''' error.
        ''' </summary>
        Public Function getPrintFunctionTypeFromString(t As String) As printFunction
            Select Case UCase(t)
                Case "PREVIEW"
                    Return printFunction.preview
                Case "PRINT"
                    Return printFunction.print
                Case "CSV"
                    Return printFunction.csv
                Case "PDF"
                    Return printFunction.pdf
                Case "EMAIL"
                    Return printFunction.email
                Case Else
                    Return printFunction.preview
            End Select
        End Function
    End Class

End Class
