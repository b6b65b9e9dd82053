' Splits a Date into day, month and year integers through ByRef arguments, ignoring the time part.
Option Explicit On
Imports System.Data.Odbc
Imports Microsoft.VisualBasic
Imports Sage200onlineLib

Partial Class XMLApiClass


    Public Sub SplitDateData(ByVal theDate As Date, ByRef theDay As Integer, ByRef theMonth As Integer, ByRef theYear As Integer)
        theDay = theDate.Day
        theMonth = theDate.Month
        theYear = theDate.Year
    End Sub
End Class
