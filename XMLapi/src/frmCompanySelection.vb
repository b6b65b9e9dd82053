Public Class frmCompanySelection

    Public retOk As Boolean = False
    Public ret_CompanyName As String = ""
    Public ret_CompanyPATH As String = ""
    Public ret_CopmanyCode As String = ""


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SelectCompany()
    End Sub

    Public Sub SelectCompany()
        Dim selectedItems As ListView.SelectedListViewItemCollection = CompanyListView.SelectedItems
        ' MultiSelect is off, so this loop takes at most one row; subitems 0, 1 and 2 follow the
        ' code, name and path columns.
        For Each aSelected As ListViewItem In selectedItems
            ret_CopmanyCode = aSelected.SubItems.Item(0).Text
            ret_CompanyName = aSelected.SubItems.Item(1).Text
            ret_CompanyPATH = aSelected.SubItems.Item(2).Text
        Next

        ' Close ends the modal dialog; a closed dialog is not disposed, so the caller can still
        ' read these public fields afterwards. (Under Mono a dialog ended by Hide leaves the
        ' forms it disabled disabled.)
        retOk = True
        Me.Close()

    End Sub

    Private Sub frmCompanySelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        acc.GetCompanyListToDisplay(CompanyListView)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        retOk = False
        Me.Close()
    End Sub

    Private Sub CompanyListView_DoubleClick(sender As Object, e As EventArgs) Handles CompanyListView.DoubleClick
        SelectCompany()
    End Sub

    Private Sub CompanyListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompanyListView.SelectedIndexChanged
        ' OK starts disabled and is enabled only while a row is selected.
        Button1.Enabled = CompanyListView.SelectedItems.Count > 0
    End Sub
End Class
