Public Class frmCompanySelection
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stays False unless OK or a double-click chose a company; the caller reads the ret_ fields
    ''' after the dialog ends.
    ''' </summary>
    Public retOk As Boolean = False
    Public ret_CompanyName As String = ""
    Public ret_CompanyPATH As String = ""
    Public ret_CopmanyCode As String = ""


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SelectCompany()
    End Sub
    Public Sub SelectCompany()
        Dim items As ListView.SelectedListViewItemCollection = CompanyListView.SelectedItems
        Dim item As ListViewItem

        ' MultiSelect is off, so at most one row; with none selected the ret_ fields keep their
        ' earlier values while retOk is still set.
        For Each item In items
            ' Subitem order follows the columns: code, name, path.
            ret_CopmanyCode = item.SubItems(0).Text
            ret_CompanyName = item.SubItems(1).Text

            ret_CompanyPATH = item.SubItems(2).Text
        Next item

        retOk = True
        ' Closing ends the modal dialog without disposing it, so the caller can still read the
        ' results. (Under Mono a dialog ended by Hide leaves the forms it disabled disabled.)
        Me.Close()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        retOk = False
        Me.Close()
    End Sub

    Private Sub CompanyListView_DoubleClick(sender As Object, e As EventArgs) Handles CompanyListView.DoubleClick
        SelectCompany()
    End Sub

    Private Sub CompanyListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompanyListView.SelectedIndexChanged
        'dont allow the ok button to be pressed until one company has been selected
        Button1.Enabled = True
    End Sub
End Class
