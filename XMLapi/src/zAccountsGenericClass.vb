''' <summary>
''' Small helpers for the import: a date plausibility check that warns through a message box, a
''' blank-date test, per-run counters and warning flags, and a map of user-defined field values
''' keyed by name.
''' </summary>
Public Class zTransactionFunctions
    Public Function ValidateDate(Title As String, D As Date) As Boolean
        ' Accepts dates after ten years ago and before one year ahead, with both ends exclusive;
        ' otherwise it shows a critical message with the title and date and returns False.
        If D > Now.AddYears(-10) And D < Now.AddYears(+1) Then Return True
        ValidateDate = False
        MsgBox(Title & " date is invalid = " & Format(D, "ddd dd MMM yyyy"), MsgBoxStyle.Critical, ApplicationName)
    End Function
    Public Function ValidateDateIsBlank(D As Date) As Boolean
        ' Any date more than 100 years back, including the default Date value, counts as blank.
        If D > Now.AddYears(-100) Then Return False
        Return True
    End Function
End Class

Public Class zSage200TransactionStatus

    Public Count_Add As Int64 = 0       'sales order
    Public Count_Update As Int64 = 0    'sales order
    Public Count_Error As Int64 = 0     'sales order
    Public frmStatusCount As Int64 = 0     'sales order
    Public Count_line As Int64 = 0      'Orderline
    Public LastSOPAllocationSataus As String = ""

    Public A31_WarningSupressed As Boolean = False
    Public A33_WarningSupressed As Boolean = False
    Public A15_WarningSupressed As Boolean = False

    ''' <summary>
    ''' Clears the warning-suppression flags and the last allocation status for a new run; the
    ''' counts are left as they are.
    ''' </summary>
    Public Sub resetNewProcess()
        A31_WarningSupressed = False
        A33_WarningSupressed = False
        A15_WarningSupressed = False
        LastSOPAllocationSataus = ""
    End Sub

    ''' <summary>
    ''' Only the line counter restarts for each transaction.
    ''' </summary>
    Public Sub resetCauseNewTransaction()
        Count_line = 0
    End Sub

End Class

Public Class zUserDefinables

    Public list As New Dictionary(Of String, userdefinedField)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' An entry with an empty SQL name is ignored. A repeated _WelneNexName throws, as
    ''' Dictionary.Add does.
    ''' </summary>
    Public Sub AddValue(_WelneNexName As String, _SQLName As String, _fieldValue As Object)
        If _SQLName = "" Then Exit Sub
        Dim v As New userdefinedField
        With v
            .SQLName = _SQLName
            .fieldValue = _fieldValue
        End With
        list.Add(_WelneNexName, v)
    End Sub
    Public Class userdefinedField

        Public SQLName As String = ""
        Public fieldValue As Object
    End Class


End Class
