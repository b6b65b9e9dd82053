''' <summary>
''' Lays two records side by side, field by field, and writes them to a text file. AddItem1 adds
''' a row from the first record with the field's details, AddItem2 puts the second record's value
''' next to it. Columns: field, value 1, value 2, line no, length, type, description.
''' </summary>
Public Class ComparisonClass
    ''' <summary>
    ''' Leaves out rows whose two values are the same.
    ''' </summary>
    Public ShowDiffOnly As Boolean = False
    ''' <summary>
    ''' Pads the columns with spaces to line up in a text editor; otherwise they are tab separated.
    ''' </summary>
    Public PadOutForTextPad As Boolean = False

    Private filters As New List(Of String)
    Private keys As New List(Of String)
    Private rows As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Keeps only fields whose name holds one of the comma separated words (any case); an empty
    ''' list keeps all.
    ''' </summary>
    Public Sub AddFilters(ByVal FilterCommaList As String)
        For Each f As String In Split(FilterCommaList & "", ",")
            If Trim(f) <> "" Then filters.Add(Trim(f))
        Next
    End Sub

    Public Sub AddItem1(ByVal key As String, ByVal FieldName As Object, ByVal Value As Object, ByVal LineNo As Object, ByVal Length As Object, ByVal FieldType As Object, ByVal Description As Object)
        If Not rows.ContainsKey(key) Then keys.Add(key)
        rows(key) = {Convert.ToString(FieldName), Convert.ToString(Value), "", Convert.ToString(LineNo), Convert.ToString(Length), Convert.ToString(FieldType), Convert.ToString(Description)}
    End Sub

    Public Sub AddItem2(ByVal key As String, ByVal Value As Object)
        If Not rows.ContainsKey(key) Then AddItem1(key, key, "", "", "", "", "")
        rows(key)(2) = Convert.ToString(Value)
    End Sub

    Public Sub dumpToFile(ByVal FileName As String)
        Dim keep As New List(Of String())
        For Each k As String In keys
            Dim r() As String = rows(k)
            If k <> "_Heading" Then
                If filters.Count > 0 AndAlso Not filters.Exists(Function(f) InStr(k, f, CompareMethod.Text) > 0) Then Continue For
                If ShowDiffOnly AndAlso r(1) = r(2) Then Continue For
            End If
            keep.Add(r)
        Next
        Dim widths(6) As Integer
        For Each r As String() In keep
            For c As Integer = 0 To 6
                widths(c) = Math.Max(widths(c), r(c).Length)
            Next
        Next
        Dim sb As New System.Text.StringBuilder
        For Each r As String() In keep
            For c As Integer = 0 To 6
                If PadOutForTextPad Then
                    sb.Append(r(c).PadRight(widths(c) + 2))
                Else
                    sb.Append(r(c))
                    If c < 6 Then sb.Append(vbTab)
                End If
            Next
            sb.AppendLine()
        Next
        IO.File.WriteAllText(FileName, sb.ToString)
    End Sub
End Class
