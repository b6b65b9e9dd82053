' Plain stand-in for the desktop accounts' data objects (SDO): posting objects (TransactionPost, StockPost, InvoicePost, SopPost, PopPost).
Imports System.Collections.Generic
Imports System.Linq

Namespace SageDataObjectStandIn

    ''' <summary>
    ''' Header(name).Value + Items.Add().Fields(name).Value, then Update. Stores what it is given; the only arithmetic is
    ''' summing the items into the header, moving the account BALANCE and the stock quantity.
    ''' </summary>
    Public Class SdoPost
        Private ReadOnly ws As SdoWorkspace
        Private ReadOnly Kind As String
        Public ReadOnly Property Header As New SdoFields
        Public ReadOnly Property Items As New SdoPostItems

        Friend Sub New(w As SdoWorkspace, k As String)
            ws = w : Kind = k
        End Sub

        Public Function Update() As Boolean
            Try
                Select Case Kind
                    Case "TransactionPost" : Return PostTransaction()
                    Case "StockPost" : Return PostStock()
                    Case "InvoicePost" : Return PostDocument("InvoiceRecord", "InvoiceItem", "INVOICE_NUMBER")
                    Case "SopPost" : Return PostDocument("SOPRecord", "SOPItem", "ORDER_NUMBER")
                    Case Else : Return PostDocument("POPRecord", "POPItem", "ORDER_NUMBER")
                End Select
            Catch ex As Exception
                Return ws.Fail(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' HeaderData row (HEADER_NUMBER = its record number, Net_Amount/Tax_Amount summed, Amount_Paid 0) with one SplitData row
        ''' per item (TRAN_NUMBER = its record number). Types 1-5 need a SalesRecord, 6-10 a PurchaseRecord (ACCOUNT_REF);
        ''' its BALANCE moves by net+tax: up for types 1, 5, 6, 10, down for the others. FIRST_SPLIT is set in Header.
        ''' </summary>
        Private Function PostTransaction() As Boolean
            Dim typ = CInt(SdoTable.N(Header("TYPE").Value))
            Dim acct = SdoTable.S(Header("ACCOUNT_REF").Value)
            Dim ledgerTable = If(typ >= 1 AndAlso typ <= 5, "SalesRecord", If(typ >= 6 AndAlso typ <= 10, "PurchaseRecord", ""))
            Dim account As SdoRow = Nothing
            If ledgerTable <> "" Then
                account = ws.Table(ledgerTable).FindRow("ACCOUNT_REF", acct)
                If account Is Nothing Then Return ws.Fail("Account '" & acct & "' not found in " & ledgerTable & ".")
            End If
            If Items.List.Count = 0 Then Return ws.Fail("The posting has no items.")

            Dim hd = ws.Table("HeaderData"), sd = ws.Table("SplitData")
            Dim h = hd.NewRow()
            Copy(Header.Data, h.Data)
            h.Data("HEADER_NUMBER") = h.RecNo
            If h.V("POSTED_DATE") Is Nothing Then h.Data("POSTED_DATE") = If(h.V("DATE"), Date.Today)
            If h.V("DATE_DUE") Is Nothing Then h.Data("DATE_DUE") = If(h.V("DATE"), Date.Today)
            Dim net = 0.0, tax = 0.0
            For Each it In Items.List
                Dim s = sd.NewRow()
                Copy(it.Fields.Data, s.Data)
                For Each f In {"NET_AMOUNT", "TAX_AMOUNT"}
                    If s.V(f) Is Nothing Then s.Data(f) = SdoTable.N(s.V("FOREIGN_" & f))
                    If s.V("FOREIGN_" & f) Is Nothing Then s.Data("FOREIGN_" & f) = s.V(f)
                Next
                s.Data("HEADER_NUMBER") = h.RecNo : s.Data("TRAN_NUMBER") = s.RecNo
                If s.V("TYPE") Is Nothing Then s.Data("TYPE") = typ
                If s.V("DATE") Is Nothing Then s.Data("DATE") = h.V("DATE")
                s.Data("ACCOUNT_REF") = acct : s.Data("AMOUNT_PAID") = 0.0 : s.Data("FOREIGN_AMOUNT_PAID") = 0.0
                If it.Project IsNot Nothing Then s.Data("PROJECT_REF") = RefOf(it.Project)
                If it.CostCode IsNot Nothing Then s.Data("COST_CODE_REF") = RefOf(it.CostCode)
                net += SdoTable.N(s.V("NET_AMOUNT")) : tax += SdoTable.N(s.V("TAX_AMOUNT"))
                If h.V("FIRST_SPLIT") Is Nothing Then h.Data("FIRST_SPLIT") = s.RecNo
                h.Data("LAST_SPLIT") = s.RecNo
            Next
            ' Only the ledger account's BALANCE is moved below; NominalRecord rows are never
            ' touched, whereas a real transaction posting also updates the nominal codes named in
            ' its splits.
            h.Data("Net_Amount") = net : h.Data("Tax_Amount") = tax : h.Data("Amount_Paid") = 0.0
            hd.Save() : sd.Save()
            If account IsNot Nothing Then
                account.Data("BALANCE") = SdoTable.N(account.V("BALANCE")) + If(typ = 1 OrElse typ = 5 OrElse typ = 6 OrElse typ = 10, 1, -1) * (net + tax)
                ws.Table(ledgerTable).Save()
            End If
            Header.Data("FIRST_SPLIT") = h.V("FIRST_SPLIT") : Header.Data("HEADER_NUMBER") = h.RecNo
            Return True
        End Function

        ''' <summary>
        ''' Allocates amount between two SplitData rows (recNo, e.g. an invoice line, and split, e.g. the receipt's FIRST_SPLIT):
        ''' AMOUNT_PAID/FOREIGN_AMOUNT_PAID of both splits and Amount_Paid of both headers go up, and each split gets a UsageData row.
        ''' </summary>
        Public Function AllocatePayment(recNo As Object, split As Object, amount As Object, allocationDate As Object) As Boolean
            Dim hd = ws.Table("HeaderData"), sd = ws.Table("SplitData"), ud = ws.Table("UsageData")
            Dim a = sd.ByRecNo(CInt(recNo)), b = sd.ByRecNo(CInt(split))
            If a Is Nothing OrElse b Is Nothing Then Return ws.Fail("Split " & If(a Is Nothing, recNo, split) & " not found.")
            Dim amt = CDbl(amount)
            For Each pair In {({a, b}), ({b, a})}
                Dim s = pair(0), other = pair(1)
                s.Data("AMOUNT_PAID") = SdoTable.N(s.V("AMOUNT_PAID")) + amt
                s.Data("FOREIGN_AMOUNT_PAID") = SdoTable.N(s.V("FOREIGN_AMOUNT_PAID")) + amt
                Dim h = hd.ByRecNo(CInt(SdoTable.N(s.V("HEADER_NUMBER"))))
                If h IsNot Nothing Then h.Data("Amount_Paid") = SdoTable.N(h.V("Amount_Paid")) + amt
                Dim oh = hd.ByRecNo(CInt(SdoTable.N(other.V("HEADER_NUMBER"))))
                Dim u = ud.NewRow()
                u.Data("SPLIT_NUMBER") = s.RecNo : u.Data("USED_SPLIT") = other.RecNo : u.Data("DATE") = allocationDate
                u.Data("REFERENCE") = If(oh Is Nothing, "", SdoTable.S(oh.V("INV_REF")))
                u.Data("DETAILS") = other.V("DETAILS") : u.Data("AMOUNT") = amt
            Next
            hd.Save() : sd.Save() : ud.Save()
            Return True
        End Function

        ''' <summary>One StockTran row per item; StockRecord QTY_IN_STOCK goes down for types 2, 4, 6, 9, 10 and up otherwise.</summary>
        Private Function PostStock() As Boolean
            Dim st = ws.Table("StockRecord"), tr = ws.Table("StockTran")
            If Items.List.Count = 0 Then Return ws.Fail("The posting has no items.")
            Dim rows As New List(Of SdoRow)
            For Each it In Items.List
                Dim code = SdoTable.S(If(it.Fields("STOCK_CODE").Value, Header("STOCK_CODE").Value))
                Dim r = st.FindRow("STOCK_CODE", code)
                If r Is Nothing Then Return ws.Fail("Stock code '" & code & "' not found.")
                rows.Add(r)
            Next
            For i = 0 To Items.List.Count - 1
                Dim it = Items.List(i), r = rows(i)
                Dim qty = SdoTable.N(it.Fields("QUANTITY").Value)
                Dim outward = {2, 4, 6, 9, 10}.Contains(CInt(SdoTable.N(it.Fields("TYPE").Value)))
                r.Data("QTY_IN_STOCK") = SdoTable.N(r.V("QTY_IN_STOCK")) + If(outward, -qty, qty)
                Dim t = tr.NewRow()
                Copy(it.Fields.Data, t.Data)
                t.Data("STOCK_CODE") = r.V("STOCK_CODE")
                If Header("LOCATION").Value IsNot Nothing Then t.Data("LOCATION") = Header("LOCATION").Value
                If it.Project IsNot Nothing Then t.Data("PROJECT_REF") = RefOf(it.Project)
                If it.CostCode IsNot Nothing Then t.Data("COST_CODE_REF") = RefOf(it.CostCode)
            Next
            st.Save() : tr.Save()
            Return True
        End Function

        ''' <summary>Header row in headerTable (number = next free if not given, set back in Header), items linked by HEADER_NUMBER.</summary>
        Private Function PostDocument(headerTable As String, itemTable As String, numberField As String) As Boolean
            Dim ht = ws.Table(headerTable), it = ws.Table(itemTable)
            Dim h = ht.NewRow()
            Copy(Header.Data, h.Data)
            If SdoTable.N(h.V(numberField)) = 0 Then h.Data(numberField) = CLng(ht.Rows.Max(Function(r) SdoTable.N(r.V(numberField)))) + 1
            h.Data("HEADER_NUMBER") = h.RecNo
            For Each i In Items.List
                Dim r = it.NewRow()
                Copy(i.Fields.Data, r.Data)
                r.Data("HEADER_NUMBER") = h.RecNo
                If i.Project IsNot Nothing Then r.Data("PROJECT_REF") = RefOf(i.Project)
                If i.CostCode IsNot Nothing Then r.Data("COST_CODE_REF") = RefOf(i.CostCode)
            Next
            ht.Save() : it.Save()
            Header.Data(numberField) = h.V(numberField) : Header.Data("HEADER_NUMBER") = h.RecNo
            Return True
        End Function

        Private Shared Sub Copy(src As Dictionary(Of String, Object), dst As Dictionary(Of String, Object))
            For Each kv In src : dst(kv.Key) = kv.Value : Next
        End Sub

        Friend Shared Function RefOf(o As Object) As String
            If TypeOf o Is SdoProject Then Return DirectCast(o, SdoProject).Reference
            If TypeOf o Is SdoItem Then Return DirectCast(o, SdoItem).Reference
            If TypeOf o Is SdoRecord Then Return SdoTable.S(If(DirectCast(o, SdoRecord).Fields("ACCOUNT_REF").Value, DirectCast(o, SdoRecord).Fields("STOCK_CODE").Value))
            Return SdoTable.S(o)
        End Function
    End Class

    Public Class SdoPostItems
        Friend ReadOnly List As New List(Of SdoPostItem)
        Public Function Add() As SdoPostItem
            Dim i As New SdoPostItem
            List.Add(i)
            Return i
        End Function
    End Class

    Public Class SdoPostItem
        Public ReadOnly Property Fields As New SdoFields
        Public Project As Object
        Public CostCode As Object
    End Class

End Namespace
