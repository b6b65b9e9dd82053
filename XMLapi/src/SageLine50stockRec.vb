Public Class SageLine50stockRec
    ''' <summary>
    ''' Item fields default to empty text or zero, so an unfilled record still prints and compares
    ''' without null checks.
    ''' </summary>
    Public stkCode As String = "" ' Stock Key 
    Public Desc As String = "" ' Description
    Public ItemType As Long = 0 ' Stock Type 
    Public StockCategory As Long = 0 ' Stock Category 
    Public location As String = "" ' Stock Location 
    Public glSales As String = "" ' Sales NOM Acct 
    Public glPurchase As String = "" ' Purchase NOM Acct 
    Public QtyFree As Double = 0 ' Quantity Free 
    Public QtyAllocated As Double = 0 ' Quantity on Order Allocated by SOP 
    Public QtyInStock As Double = 0 ' Quantity in Stock 
    Public QtyOnOrder As Double = 0 ' Quantity Outstanding on Purchase Orders 
    Public QtyReorder As Double = 0 ' Quantity to Reorder 
    Public QtyReorderLevel As Double = 0 ' Reorder Level 
    Public SalesPrice As Double = 0 ' Sales Price A 
    Public AvgCost As Double = 0 ' Costing: Average Cost 
    Public LastCostPrice As Double = 0 ' Costing: Replacement At Cost Price 
    Public LastCostPriceDisc As Double = 0 ' Costing: Replacement At Cost Price After Disc 
    Public suppAcc As String = "" ' Primary Supplier 
    Public cust1 As String = "" ' User-Defined Field 1
    Public cust2 As String = "" ' User-Defined Field 1
    Public cust3 As String = "" ' User-Defined Field 1
    Public TLUnitPrice As Double = 0 ' Trade Line Price 
    Public UnitOfSale As String = "" ' Unit of Sale 
    Public SuppPartNumber As String = "" ' Attribute 1: Supplier Part Nu 
    Public DefaultTaxCode As Long = 0 ' Attribute 2: Default Tax Code 
    Public DefaultDepartment As Long = 0 ' Department Code 
    Public IntrastatCommidityCode As String = "" ' Attribute 15: Intrastat Combin 
    Public IntrastatDutyCode As String = "" ' Attribute 16: Intrastat Duty Co 
    Public IsBOM As Boolean = False
    Public CalcPriceAccountCode As String = ""
    Public CalcPriceIsCustomer As String = ""


    ''' <summary>
    ''' Prints only a subset of the fields, one "label:value" per line with CRLF. For example, code
    ''' "A1" with description "Bolt" starts "stkCode:A1, Bolt".
    ''' </summary>
    Public Function RecordToText() As String
        Dim result As String
        result = "stkCode:" & stkCode & ", " & Desc & vbCrLf
        ' ItemType is printed as the raw number; GetTypeName gives the readable form.
        result = result & "ItemType:" & ItemType & vbCrLf 'use getTypeName function
        result = result & "StockCategory:" & StockCategory & vbCrLf
        result = result & "gl:" & glSales & vbCrLf
        result = result & "location:" & location & vbCrLf
        result = result & "QtyAllocated:" & QtyAllocated & vbCrLf
        result = result & "QtyInStock:" & QtyInStock & vbCrLf
        result = result & "QtyOnOrder:" & QtyOnOrder & vbCrLf
        result = result & "QtyReorder:" & QtyReorder & vbCrLf
        result = result & "QtyReorderLevel:" & QtyReorderLevel & vbCrLf
        result = result & "SalesPrice:" & SalesPrice & vbCrLf
        result = result & "SuppPartNumber:" & SuppPartNumber & vbCrLf
        result = result & "DefaultTaxCode:" & DefaultTaxCode & vbCrLf
        result = result & "IntrastatCommidityCode:" & IntrastatCommidityCode & vbCrLf
        result = result & "IntrastatDutyCode:" & IntrastatDutyCode & vbCrLf
        RecordToText = result
    End Function

    ''' <summary>
    ''' Maps 0, 1 and 2 to type names. Any other value, including negatives, gives "N/A" rather than
    ''' an error.
    ''' </summary>
    Function GetTypeName(ItemType As Long) As String
        Select Case ItemType
            Case 0
                Return "StockItem"
            Case 1 ' ' NonStockItem
                Return "NonStockItem"
            Case 2 ' ' Service Item
                Return "ServiceItem"
            Case Else
                Return "N/A"
        End Select
    End Function
End Class
