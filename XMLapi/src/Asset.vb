''' <summary>
''' Holds a company name and path pair, and wraps asset category lookup: SageLine50Asset hands its
''' handle object to a category list that caches non-empty category names keyed by record number.
''' </summary>
Public Class curDBclass
    Public CompanyList_Name As String = ""
    Public CompanyList_Path As String = ""
End Class

Public Class SageLine50Asset
    Public Category As SageLine50assetCategory

    Dim ows As Object
    Sub New(ByRef w As Object)
        ows = w
        Category = New SageLine50assetCategory(ows)
    End Sub
    Public Sub ResetAllCache()
        Me.Category.ResetAllCache()
    End Sub

End Class

Public Class SageLine50assetCategory
    Inherits SageLine50_CommonSearch
    Sub New(ByRef w As Object)
        MyBase.New(w)
    End Sub


    Public Overrides Sub LoadRecsIfNeedBe()
        Dim c As String = ""
        If listRead Then Exit Sub
        Dim tbl As Object = ows.CreateObject("AssetCategory")
        Dim lngCount As Integer = tbl.Count

        ' Records are read by 1-based position up to Count; blank names are skipped, so keys can
        ' have gaps.
        For n As Integer = 1 To lngCount Step 1
            tbl.Read(n)
            c = tbl.Fields.Item("NAME").Value
            If c <> "" Then recList.Add(n, c)
        Next
        tbl = Nothing
        listRead = True
    End Sub
End Class
