''' <summary>
''' Reads every stock category record once, keeping each one whose NAME is not empty in the
''' inherited recList under its record number, and can render the kept entries as text.
''' </summary>
Public Class SageLine50stockCategory
    Inherits SageLine50_CommonSearch


    Public Sub New(ByRef w As Object)
        MyBase.New(w)

    End Sub
    Public Overrides Sub LoadRecsIfNeedBe()
        If listRead Then Exit Sub

        Dim objViews As Object
        Dim intTotalRecordCount As Integer
        Dim intRecordCount As Integer

        Dim stockCategory As String
        objViews = ows.CreateObject("StockCategory")
        intTotalRecordCount = objViews.Count
        stockCategory = ""

        ' Records are read by 1-based position up to Count, and blank names are skipped, so keys
        ' can have gaps (blank record 2 leaves keys 1 and 3).
        For intRecordCount = 1 To intTotalRecordCount
            objViews.Read(intRecordCount)
            stockCategory = objViews.Fields.Item("NAME").Value
            If stockCategory <> "" Then
                recList.Add(intRecordCount, stockCategory)
            End If
        Next intRecordCount
        objViews = Nothing
        listRead = True
    End Sub
    Function GetStockCategoryToString() As String
        LoadRecsIfNeedBe()
        Dim res As String = ""
        For Each rec In recList
            res = res & rec.Key & " - " & rec.Value & vbCrLf
        Next
        Return res
    End Function

End Class
