''' <summary>
''' Switches the Windows default printer for a while through the WScript.Network COM object and then
''' switches it back. tempSetPrinterTo records the current default in oldDefaultPrinterName before
''' changing it, and tempSetPrinterToBack restores that name, so both must be called in that order
''' on the same instance. The other members list installed printers, check a name against them and
''' read the current default.
''' </summary>
Public Class zPrinterClass
    Dim oldDefaultPrinterName As String = ""
    Function tempSetPrinterTo(PrinterName As String) As Boolean
        Dim ret As Boolean = False
        Try

            ' An empty name stands for the current default, so the later set call leaves the
            ' default as it was.
            If PrinterName = "" Then PrinterName = getDefaultPrinter()
            Dim doc As New System.Drawing.Printing.PrintDocument
            ' Read before the change so that the restore has the earlier name.
            oldDefaultPrinterName = doc.PrinterSettings.PrinterName

            Dim ws As Object = CreateObject("WScript.Network")

            If True Then
                'set the default printer 
                ws.SetDefaultPrinter(PrinterName)
            End If
        Catch ex As Exception
            MsgBox("Exception when setting default printer using WScript.Network object")
        End Try
        Return ret
    End Function
    Sub tempSetPrinterToBack()
        Dim ws As Object = CreateObject("WScript.Network")
        ws.SetDefaultPrinter(oldDefaultPrinterName)

    End Sub
    Sub getListOfPrinters(listBox1 As System.Windows.Forms.ComboBox)

        'Check Limit: Retrieve the number of printers in the Printers Collection.


        For intPrinters As Integer = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            'prints all the printers names
            Dim sData As String = Drawing.Printing.PrinterSettings.InstalledPrinters.Item(intPrinters)
            listBox1.Items.Add(sData) ' PrintReports.c PrinterComboBox
        Next

    End Sub

    Function validate(PrinterName)
        validate = False
        Dim sData As String
        For intPrinters As Integer = 0 To Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            'prints all the printers names
            sData = Drawing.Printing.PrinterSettings.InstalledPrinters.Item(intPrinters)
            ' Exact string equality with the installed printer names; the loop stops at the first
            ' match.
            If PrinterName = sData Then
                validate = True
                Exit For
            End If
        Next

    End Function

    Function getDefaultPrinter() As String
        Dim doc As New System.Drawing.Printing.PrintDocument
        Return doc.PrinterSettings.PrinterName
    End Function
End Class
