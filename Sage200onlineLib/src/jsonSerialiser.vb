' Builds JSON text line by line in a buffer. Each add writes "name":value after the current
' indent, with a comma before every field but the first of a record. StartNewRecord resets that
' comma rule, and indent and indentBack change the prefix. getJson wraps the buffer in braces, and
' getJsonSimple returns it bare.
Imports Sage200onlineLib.zzText
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text

Public Class jsonSerialiser

    Dim jsonRec As New StringBuilder
    ''' <summary>
    ''' True until the current record's first field is written. doStart clears it, so later fields
    ''' get a leading comma.
    ''' </summary>
    Dim first As Boolean = True
    Dim indentCount As Long = 0
    Dim indentStr As String = ""

    ''' <summary>
    ''' The count never goes below zero, and the prefix is rebuilt from it.
    ''' </summary>
    Public Sub indentBack()
        indentCount -= 1
        If indentCount < 0 Then
            indentCount = 0
        End If
        indentStr = RepeatString("   ", indentCount)
    End Sub
    Public Sub indent()
        indentCount += 1
        indentStr = RepeatString("   ", indentCount)
    End Sub

    Public Sub add(name As String, v As Int64)
        jsonRec.AppendLine(doStart() & """" & name & """:" & v)
    End Sub

    Public Sub add(name As String, v As Double)
        ' Always four decimals with a point whatever the culture, e.g. 3.5 becomes 3.5000.
        jsonRec.AppendLine(doStart() & """" & name & """:" & v.ToString("#0.0000", Globalization.CultureInfo.InvariantCulture))
    End Sub
    Public Sub add(name As String, v As Date)
        ' Json.NET writes the date as a quoted string.
        jsonRec.AppendLine(doStart() & """" & name & """:" & JsonConvert.SerializeObject(v))
    End Sub
    Public Sub addArray(name As String, v As String)
        ' v is inserted unescaped, so it must already be valid JSON, such as an array built
        ' elsewhere.
        jsonRec.AppendLine(doStart() & """" & name & """:" & v & "")
    End Sub
    Public Sub add(name As String, v As String)
        ' Quoted and escaped, so quotes, backslashes and line breaks in v stay inside the value.
        jsonRec.AppendLine(doStart() & """" & name & """:" & JsonConvert.ToString(v))
    End Sub
    Public Sub add(name As String, v As Boolean)
        If v Then
            jsonRec.AppendLine(doStart() & """" & name & """:true")
        Else
            jsonRec.AppendLine(doStart() & """" & name & """:false")
        End If
    End Sub

    Public Sub addAppendLine(v As String)
        ' Writes raw text with no indent or comma and leaves first unchanged.
        jsonRec.AppendLine(v)
    End Sub
    Public Sub addAppend(v As String)
        jsonRec.Append(v)
    End Sub

    Public Function getindent() As String
        Return indentStr
    End Function

    Public Function getJson() As String
        Return "{" & jsonRec.ToString & "}"
    End Function

    Public Function getJsonSimple() As String
        Return jsonRec.ToString
    End Function


    ''' <summary>
    ''' After StartNewRecord, adding a and then b gives "a" with no comma and then the indent, a
    ''' comma and "b".
    ''' </summary>
    Private Function doStart() As String
        If first Then
            first = False
            Return indentStr
        End If
        Return indentStr & ","
    End Function

    ''' <summary>
    ''' Call this before each new object's fields. The indent is not reset.
    ''' </summary>
    Public Sub StartNewRecord()
        first = True
    End Sub
End Class
