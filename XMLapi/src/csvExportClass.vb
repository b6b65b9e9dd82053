' Builds CSV text in memory, one row at a time: the appendLineData overloads and
' appendLineDataWithDatatypeID add fields to a row buffer, finishedLine moves the finished row
' into the main buffer, and save passes that buffer to Tools.file.WriteTextToFile. After more than
' 5000 rows, finishedLine calls save itself and resets its count. Text fields are quoted, while
' numbers, dates and Booleans are not.
Imports System.Text
Imports XMLapi.Globals

''' <summary>
''' exportFormat_True = "1"
''' exportFormat_False =  "0"
''' exportFormat_Date= "yyyy-MM-dd"
''' </summary>
Public Class csvExportClass
    Private csv As New StringBuilder
    Private line As New StringBuilder
    ''' <summary>
    ''' Tells each append whether to put a comma before its field; finishedLine resets it for the
    ''' next row.
    ''' </summary>
    Dim lineHasData As Boolean = False
    Dim filename As String = ""
    Dim DoFileFlg As Boolean = True
    Public exportFormat_dp As Long = 2
    Public exportFormat_True As String = "1"
    Public exportFormat_False As String = "0"
    Public exportFormat_Date As String = "yyyy-MM-dd"
    Public dpFormat As String = "1"
    Const purgeBufferAfterXlines = 5000
    Private lineCount As Long = 0


    Sub New(filename_ As String, exportFormat_dp_ As Long, exportFormat_True_ As String, exportFormat_False_ As String, exportFormat_Date_ As String)
        filename = filename_
        exportFormat_dp = exportFormat_dp_
        exportFormat_True = exportFormat_True_
        exportFormat_False = exportFormat_False_
        exportFormat_Date = exportFormat_Date_
        ' The format is "#0." followed by the zeros from RepeatString; with two zeros, 3.14159
        ' gives 3.14 and 0.5 gives 0.50.
        dpFormat = "#0." & Tools.Text.RepeatString("0", exportFormat_dp)
    End Sub

    Public Sub DontDoFile(DontDoFileFlg_ As Boolean)
        ' The flag is inverted: passing True keeps rows out of the main buffer and stops save from
        ' writing.
        DoFileFlg = Not DontDoFileFlg_
    End Sub

    Function save()
        If DoFileFlg Then Tools.file.WriteTextToFile(filename, csv.ToString(), -1, -1)
    End Function

    Public Sub appendTitles(t As String)
        ' Every comma becomes "," inside outer quotes, so a,b is written as "a","b". Titles go to
        ' the main buffer even when file output is off.
        csv.AppendLine("""" & t.Replace(",", """,""") & """")
    End Sub

    ''' <summary>
    ''' add a nice return to the "file", very usefull
    ''' </summary>
    Sub finishedLine()
        If DoFileFlg Then csv.AppendLine(line.ToString())
        ' The row is cleared and counted whether or not it was kept.
        line.Clear()
        lineHasData = False
        lineCount += 1
        If lineCount > purgeBufferAfterXlines Then
            save()
            lineCount = 0
        End If
    End Sub

    Sub appendLineData(t As String)
        ' A quote inside the text is doubled, so the field keeps to its own column.
        t = Replace(t, """", """""")
        If lineHasData Then line.Append(",""" & t & """") Else line.Append("""" & t & """")
        lineHasData = True
    End Sub

    Sub appendLineData(t As Object)
        If IsNothing(t) Then
            ' Nothing is written as an empty quoted field.
            If lineHasData Then line.Append(",""""") Else line.Append("""""")
        Else
            appendLineData(t.ToString)
        End If
        lineHasData = True
    End Sub

    Sub appendLineData(t As Long)
        If lineHasData Then line.Append("," & t) Else line.Append(t)
        lineHasData = True
    End Sub

    Sub appendLineData(t As Boolean)
        ' A Boolean is written as its VB text, True or False, not as exportFormat_True.
        If lineHasData Then line.Append("," & t) Else line.Append(t)
        lineHasData = True
    End Sub

    Sub appendLineData(t As Double, NoDP As Long)
        ' The caller's decimal count is used here instead of dpFormat.
        If lineHasData Then line.Append("," & t.ToString("#0." & Tools.Text.RepeatString("0", NoDP), Globalization.CultureInfo.InvariantCulture)) Else line.Append(t.ToString("#0." & Tools.Text.RepeatString("0", NoDP), Globalization.CultureInfo.InvariantCulture))
        lineHasData = True
    End Sub

    Sub appendLineData(t As Double)
        ' Numbers are unquoted, so they always take a decimal point, whatever the machine's culture.
        If lineHasData Then line.Append("," & t.ToString(dpFormat, Globalization.CultureInfo.InvariantCulture)) Else line.Append(t.ToString(dpFormat, Globalization.CultureInfo.InvariantCulture))
        lineHasData = True
    End Sub

    Sub appendLineData(t As Date)
        If lineHasData Then line.Append("," & Format(t, exportFormat_Date)) Else line.Append(Format(t, exportFormat_Date))
        lineHasData = True
    End Sub

    Sub appendLineDataWithDatatypeID(t As Object, TypeID As Long)
        If IsNothing(t) Then
            ' Unlike the Object overload, Nothing is written here as a bare NULL.
            If lineHasData Then line.Append(",NULL") Else line.Append("NULL")
        Else
            Select Case TypeID
                Case 2
                    ' An unset date can come as "" (a project's), and is written as an empty field.
                    If IsDate(t) Then appendLineData(CDate(t)) Else appendLineData(t)
                Case 3, 7
                    appendLineData(CDbl(t))
                Case 4, 9, 11
                    Dim s As String = t.ToString
                    ' Any value whose text is not "0" is written as exportFormat_True.
                    If (t <> "0") Then appendLineData(exportFormat_True) Else appendLineData(exportFormat_False) 'Human reable
                Case 5
                    appendLineData(CLng(t))

                Case 6, 8
                    ' Types 6, 8 and 10 go through the Object overload, so they become quoted text
                    ' with doubled quotes.
                    appendLineData(t)
                Case 10
                    appendLineData(t)
            End Select
        End If
        lineHasData = True
    End Sub

End Class
