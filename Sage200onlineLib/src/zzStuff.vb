Imports System.IO
Imports System.Text

''' <summary>
''' The helper object behind Tools: files, text and tags. The library and the program share this
''' file; the program adds its own members in Partial parts of the same classes.
''' </summary>
Partial Friend Class zzStuff
    Public file As New zzFile
    Public Text As New zzText
    Public Tags As New zzTags
End Class

Partial Friend Class zzFile
    ''' <summary>
    ''' Reads the whole file into text. Returns False, leaving text as it was, when the file is
    ''' missing or cannot be read.
    ''' </summary>
    Public Function ReadFileToText(fileName As String, ByRef text As String) As Boolean
        Try
            If Not IO.File.Exists(fileName) Then Return False
            text = IO.File.ReadAllText(fileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes text to the file: it replaces the file when overwrite is set, else it appends.
    ''' With createFolder the folder is made first when missing.
    ''' </summary>
    Public Function WriteTextToFile(fileName As String, text As String, Optional overwrite As Boolean = False, Optional createFolder As Boolean = False) As Boolean
        Try
            Dim folder As String = Path.GetDirectoryName(fileName)
            If createFolder AndAlso folder <> "" AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            If overwrite Then
                IO.File.WriteAllText(fileName, text)
            Else
                IO.File.AppendAllText(fileName, text)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

Partial Friend Class zzText
    ''' <summary>
    ''' Returns the text before the first delimiter (all of it when there is none). With remove set,
    ''' s loses that part and the delimiter.
    ''' </summary>
    Public Function ExtractCode(ByRef s As String, remove As Boolean, delimiter As String) As String
        If IsNothing(s) Then s = ""
        Dim p As Integer = s.IndexOf(delimiter, StringComparison.Ordinal)
        Dim ret As String
        If p < 0 Then
            ret = s
            If remove Then s = ""
        Else
            ret = s.Substring(0, p)
            If remove Then s = s.Substring(p + delimiter.Length)
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Keeps the digits of s, and the decimal point, minus sign or spaces when asked: "SI 12,345"
    ''' gives "12345".
    ''' </summary>
    Public Function ExtractNumbers(s As String, Optional keepDecimalPoint As Boolean = False, Optional keepMinus As Boolean = False, Optional keepSpaces As Boolean = False) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If Char.IsDigit(c) OrElse (keepDecimalPoint AndAlso c = "."c) OrElse (keepMinus AndAlso c = "-"c) OrElse (keepSpaces AndAlso c = " "c) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function
    Public Shared Function RepeatString(s As String, count As Long) As String
        Dim sb As New StringBuilder
        For i As Long = 1 To count
            sb.Append(s)
        Next
        Return sb.ToString
    End Function
End Class

Partial Friend Class zzTags
    ''' <summary>
    ''' The text between the first startTag at or after startAt and the next endTag; notFound when
    ''' startTag is not there. Without an endTag the rest of the text is returned.
    ''' </summary>
    Public Function HTMLGetSection(startTag As String, text As String, endTag As String, Optional notFound As String = "", Optional startAt As Integer = 0) As String
        If IsNothing(text) OrElse startTag = "" Then Return notFound
        Dim p As Integer = text.IndexOf(startTag, Math.Min(Math.Max(startAt, 0), text.Length), StringComparison.Ordinal)
        If p < 0 Then Return notFound
        p += startTag.Length
        Dim q As Integer = If(endTag = "", -1, text.IndexOf(endTag, p, StringComparison.Ordinal))
        If q < 0 Then Return text.Substring(p)
        Return text.Substring(p, q - p)
    End Function
End Class
