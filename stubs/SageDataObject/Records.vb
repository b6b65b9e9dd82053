' Plain stand-in for the desktop accounts' data objects (SDO): plain-file tables, records and fields.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text

Namespace SageDataObjectStandIn

    Friend Class SdoRow
        Public RecNo As Integer
        Public ReadOnly Data As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Function V(name As String) As Object
            Dim o As Object = Nothing
            Data.TryGetValue(name, o)
            Return o
        End Function
    End Class

    ''' <summary>
    ''' One table = one file "Table.txt" in the company folder. Lines starting with # are comments; every other line is a
    ''' record: record number, then tab-separated NAME=value (text) or NAME:n= (number), :i= (integer), :d= (date), :b= (1/0).
    ''' Tabs, line breaks and backslashes in text are written as \t \n \r \\.
    ''' </summary>
    Friend Class SdoTable
        Public ReadOnly Name As String, File As String
        Public ReadOnly Rows As New List(Of SdoRow)
        Private stamp As String = ""
        Friend Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Sub New(tableName As String, folder As String)
            Name = tableName
            File = Path.Combine(folder, tableName & ".txt")
        End Sub

        ''' <summary>(Re)reads the file when its time or size changed since it was last read or written here.</summary>
        Sub Refresh()
            If Not IO.File.Exists(File) OrElse Stamped() = stamp Then Return
            stamp = Stamped()
            Rows.Clear()
            For Each line In IO.File.ReadAllLines(File, Encoding.UTF8)
                If line.Trim = "" OrElse line.StartsWith("#") Then Continue For
                Dim parts = line.Split(ControlChars.Tab)
                Dim r As New SdoRow With {.RecNo = Integer.Parse(parts(0).Trim, Inv)}
                For i = 1 To parts.Length - 1
                    Dim eq = parts(i).IndexOf("="c)
                    If eq < 1 Then Continue For
                    Dim key = parts(i).Substring(0, eq), typ = ""
                    If key.Contains(":") Then typ = key.Substring(key.IndexOf(":"c) + 1) : key = key.Substring(0, key.IndexOf(":"c))
                    r.Data(key) = Decode(typ, Unesc(parts(i).Substring(eq + 1)))
                Next
                Rows.Add(r)
            Next
        End Sub

        Sub Save()
            Dim sb As New StringBuilder("# Plain stand-in for the desktop accounts' data objects: table " & Name &
                ", one record per line (record number, then NAME=text or NAME:n|i|d|b=number|integer|date|1/0, tab-separated)" & vbLf)
            For Each r In Rows.OrderBy(Function(x) x.RecNo)
                sb.Append(r.RecNo.ToString(Inv))
                For Each kv In r.Data
                    If kv.Value Is Nothing OrElse TypeOf kv.Value Is DBNull Then Continue For
                    sb.Append(ControlChars.Tab).Append(kv.Key).Append(Encode(kv.Value))
                Next
                sb.Append(vbLf)
            Next
            IO.File.WriteAllText(File, sb.ToString, New UTF8Encoding(False))
            stamp = Stamped()
        End Sub

        Private Function Stamped() As String
            Dim fi As New FileInfo(File)
            Return fi.LastWriteTimeUtc.Ticks & "/" & fi.Length
        End Function

        Function ByRecNo(n As Integer) As SdoRow
            Return Rows.FirstOrDefault(Function(r) r.RecNo = n)
        End Function

        Function FindRow(field As String, value As Object) As SdoRow
            Return Rows.FirstOrDefault(Function(r) S(r.V(field)).Equals(S(value), StringComparison.OrdinalIgnoreCase))
        End Function

        Function NewRow() As SdoRow
            Dim r As New SdoRow With {.RecNo = If(Rows.Count = 0, 1, Rows.Max(Function(x) x.RecNo) + 1)}
            Rows.Add(r)
            Return r
        End Function

        Shared Function S(v As Object) As String
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Inv)
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, "", Convert.ToString(v, Inv))
        End Function

        Shared Function N(v As Object) As Double
            Dim d As Double
            Return If(Double.TryParse(S(v), NumberStyles.Any, Inv, d), d, 0)
        End Function

        Private Shared Function Encode(v As Object) As String
            Select Case Type.GetTypeCode(v.GetType)
                Case TypeCode.Boolean : Return ":b=" & If(CBool(v), "1", "0")
                Case TypeCode.DateTime
                    Dim d = CDate(v)
                    Return ":d=" & d.ToString(If(d.TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Inv)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    Return ":i=" & Convert.ToInt64(v).ToString(Inv)
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return ":n=" & Convert.ToDouble(v).ToString("R", Inv)
                Case Else : Return "=" & Convert.ToString(v, Inv).Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
            End Select
        End Function

        Private Shared Function Decode(typ As String, s As String) As Object
            Select Case typ
                Case "i" : Return Long.Parse(s, Inv)
                Case "n" : Return Double.Parse(s, Inv)
                Case "d" : Return Date.Parse(s, Inv)
                Case "b" : Return s = "1"
                Case Else : Return s
            End Select
        End Function

        Private Shared Function Unesc(s As String) As String
            If Not s.Contains("\") Then Return s
            Dim sb As New StringBuilder
            Dim i = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    sb.Append(If(s(i) = "t"c, vbTab, If(s(i) = "n"c, vbLf, If(s(i) = "r"c, vbCr, s(i).ToString))))
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString
        End Function
    End Class

    ''' <summary>
    ''' A record cursor over one table (or over the children of a parent record, via Link). Field values set outside
    ''' Edit/AddNew are the keys Find matches on. Rows of keyed tables are visited in key order, others in record order.
    ''' </summary>
    Public Class SdoRecord
        Private Shared ReadOnly Links As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
            {"SalesRecord", {"HeaderData", "ACCOUNT_REF", "ACCOUNT_REF", "S"}},
            {"PurchaseRecord", {"HeaderData", "ACCOUNT_REF", "ACCOUNT_REF", "P"}},
            {"HeaderData", {"SplitData", "#", "HEADER_NUMBER", ""}},
            {"SplitData", {"UsageData", "#", "SPLIT_NUMBER", ""}},
            {"InvoiceRecord", {"InvoiceItem", "#", "HEADER_NUMBER", ""}},
            {"SOPRecord", {"SOPItem", "#", "HEADER_NUMBER", ""}},
            {"POPRecord", {"POPItem", "#", "HEADER_NUMBER", ""}},
            {"StockRecord", {"StockTran", "STOCK_CODE", "STOCK_CODE", ""}}}
        Private Shared ReadOnly KeyFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"SalesRecord", "ACCOUNT_REF"}, {"PurchaseRecord", "ACCOUNT_REF"}, {"NominalRecord", "ACCOUNT_REF"},
            {"BankRecord", "ACCOUNT_REF"}, {"StockRecord", "STOCK_CODE"}, {"SalesDeliveryRecord", "REFERENCE"},
            {"PurchaseDeliveryRecord", "REFERENCE"}, {"PriceListRecord", "REFERENCE"}, {"PriceRecord", "REFERENCE"}}

        Friend Ws As SdoWorkspace, Tbl As SdoTable
        Private linkField As String, linkValue As String, ledger As String = ""
        Private view As List(Of SdoRow), pos As Integer = -1, mode As Integer, cur As Integer

        Public ReadOnly Property Fields As New SdoFields

        Friend Sub Init(w As SdoWorkspace, table As String, Optional lField As String = Nothing, Optional lValue As String = Nothing, Optional led As String = "")
            Ws = w : Tbl = w.Table(table) : linkField = lField : linkValue = lValue : ledger = led
            MoveFirst()
        End Sub

        Private Function Match(r As SdoRow) As Boolean
            If linkField Is Nothing Then Return True
            If Not SdoTable.S(r.V(linkField)).Equals(linkValue, StringComparison.OrdinalIgnoreCase) Then Return False
            Dim t = SdoTable.N(r.V("TYPE"))
            Return ledger = "" OrElse If(ledger = "S", t >= 1 AndAlso t <= 5, t >= 6 AndAlso t <= 10)
        End Function

        Private Sub BuildView()
            Tbl.Refresh()
            Dim key As String = Nothing
            Dim q = Tbl.Rows.Where(AddressOf Match).OrderBy(Function(r) r.RecNo)
            If KeyFields.TryGetValue(Tbl.Name, key) Then q = q.OrderBy(Function(r) SdoTable.S(r.V(key)).ToUpperInvariant, StringComparer.Ordinal)
            view = q.ToList()
        End Sub

        Private Function Go(i As Integer) As Boolean
            If view Is Nothing Then BuildView()
            If i < 0 OrElse i >= view.Count Then Return False
            pos = i : cur = view(i).RecNo : mode = 0
            Fields.SetFrom(view(i).Data)
            Return True
        End Function

        Public Function MoveFirst() As Boolean
            BuildView() : pos = -1 : cur = 0 : mode = 0 : Fields.SetFrom(Nothing)
            Return Go(0)
        End Function
        Public Function MoveNext() As Boolean
            Return Go(pos + 1)
        End Function

        ''' <summary>Finds the first row whose fields equal (or, partial, start with) every field value set since the last move.</summary>
        Public Function Find(Optional partialKey As Boolean = False) As Boolean
            Dim keys = Fields.Touched.Select(Function(k) New KeyValuePair(Of String, String)(k, SdoTable.S(Fields(k).Value))).ToList()
            BuildView()
            For i = 0 To view.Count - 1
                Dim r = view(i)
                If keys.All(Function(kv) If(partialKey, SdoTable.S(r.V(kv.Key)).StartsWith(kv.Value, StringComparison.OrdinalIgnoreCase),
                                                        SdoTable.S(r.V(kv.Key)).Equals(kv.Value, StringComparison.OrdinalIgnoreCase))) Then Return Go(i)
            Next
            cur = 0
            Return False
        End Function

        ''' <summary>Positions on the NominalRecord row whose CONTROL_TYPE equals the control account number.</summary>
        Public Function FindControlAccount(controlType As Object) As Boolean
            BuildView()
            Return Go(view.FindIndex(Function(r) SdoTable.N(r.V("CONTROL_TYPE")) = CDbl(controlType)))
        End Function

        Public Function AddNew() As Boolean
            Fields.SetFrom(Nothing)
            ' A new record holds the fields its table's records hold, empty (text "", numbers 0, False), as the data objects' do.
            For Each kv In Tbl.Rows.SelectMany(Function(r) r.Data)
                If Not Fields.Data.ContainsKey(kv.Key) AndAlso Not TypeOf kv.Value Is Date Then Fields.Data(kv.Key) = If(TypeOf kv.Value Is String, "", If(TypeOf kv.Value Is Boolean, CObj(False), Convert.ChangeType(0, kv.Value.GetType)))
            Next
            If linkField IsNot Nothing Then Fields.Data(linkField) = linkValue
            mode = 2
            Return True
        End Function

        Public Function Edit() As Boolean
            If cur = 0 Then Return Ws.Fail("There is no current record to edit.")
            mode = 1
            Return True
        End Function

        Public Function Update() As Boolean
            Tbl.Refresh()
            Dim r As SdoRow
            If mode = 2 Then
                r = Tbl.NewRow()
            ElseIf mode = 1 Then
                r = Tbl.ByRecNo(cur)
                If r Is Nothing Then Return Ws.Fail("Record " & cur & " of " & Tbl.Name & " no longer exists.")
            Else
                Return Ws.Fail("Update needs Edit or AddNew first.")
            End If
            r.Data.Clear()
            For Each kv In Fields.Data : r.Data(kv.Key) = kv.Value : Next
            Tbl.Save()
            cur = r.RecNo : mode = 0 : Fields.Touched.Clear()
            Return True
        End Function

        ''' <summary>Reads the record with this record number (table-wide). Not found: empty fields, False.</summary>
        Public Function Read(recordNumber As Long) As Boolean
            Tbl.Refresh()
            Dim r = Tbl.ByRecNo(CInt(recordNumber))
            mode = 0
            If r Is Nothing Then Fields.SetFrom(Nothing) : cur = 0 : Return False
            Fields.SetFrom(r.Data) : cur = r.RecNo
            BuildView() : pos = view.IndexOf(r)
            Return True
        End Function

        ''' <summary>Writes the current field values as the record with this record number (created if missing).</summary>
        Public Function Write(recordNumber As Long) As Boolean
            Tbl.Refresh()
            Dim r = Tbl.ByRecNo(CInt(recordNumber))
            If r Is Nothing Then r = New SdoRow With {.RecNo = CInt(recordNumber)} : Tbl.Rows.Add(r)
            r.Data.Clear()
            For Each kv In Fields.Data : r.Data(kv.Key) = kv.Value : Next
            Tbl.Save()
            cur = r.RecNo : mode = 0 : Fields.Touched.Clear()
            Return True
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Tbl.Refresh()
                Return Tbl.Rows.Where(AddressOf Match).Count()
            End Get
        End Property

        Public Function Open(Optional openMode As Object = 0) As Boolean
            Return True
        End Function

        Public ReadOnly Property RecordNumber As Integer
            Get
                Return cur
            End Get
        End Property

        Public Property Memo As String
            Get
                Return SdoTable.S(Fields("MEMO").Value)
            End Get
            Set(value As String)
                Fields.Data("MEMO") = value
            End Set
        End Property

        ''' <summary>The child records of the current record (SalesRecord/PurchaseRecord -> HeaderData -> SplitData -> UsageData, ...).</summary>
        Public ReadOnly Property Link As SdoRecord
            Get
                Dim spec As String() = Nothing
                If Not Links.TryGetValue(Tbl.Name, spec) Then Throw New NotSupportedException(Tbl.Name & " has no linked records.")
                Dim c As New SdoRecord
                c.Init(Ws, spec(0), spec(2), If(spec(1) = "#", cur.ToString(SdoTable.Inv), SdoTable.S(Fields(spec(1)).Value)), spec(3))
                Return c
            End Get
        End Property
    End Class

    ''' <summary>The field buffer of a record, a posting header or a posting item. Unknown names are simply added.</summary>
    Public Class SdoFields
        Implements IEnumerable
        Friend ReadOnly Data As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Touched As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As Object) As SdoField
            Get
                If TypeOf name Is String Then Return New SdoField(Me, CStr(name))
                Return New SdoField(Me, Data.Keys.ElementAt(CInt(name) - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Data.Keys.ToList().Select(Function(k) New SdoField(Me, k)).GetEnumerator()
        End Function

        Friend Sub SetFrom(d As Dictionary(Of String, Object))
            Data.Clear() : Touched.Clear()
            If d IsNot Nothing Then
                For Each kv In d : Data(kv.Key) = kv.Value : Next
            End If
        End Sub
    End Class

    ''' <summary>A never-written field reads as Nothing, which late-bound VB treats as "" for text and 0 for numbers.</summary>
    Public Class SdoField
        Private ReadOnly owner As SdoFields
        Public ReadOnly Property Name As String
        Friend Sub New(o As SdoFields, n As String)
            owner = o : Name = n
        End Sub
        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                owner.Data.TryGetValue(Name, v)
                Return v
            End Get
            Set(v As Object)
                owner.Data(Name) = v
                owner.Touched.Add(Name)
            End Set
        End Property
        Public ReadOnly Property Length As Integer
            Get
                Return SdoTable.S(Value).Length
            End Get
        End Property
        Public ReadOnly Property Type As String
            Get
                Return If(Value Is Nothing, "String", Value.GetType.Name)
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return Name
            End Get
        End Property
    End Class

End Namespace
