' Lets the user pick one code and description row from a list, or ask for a refresh. The caller
' reads the public ret fields after the form hides. Every exit uses Hide, so the form object and
' its fields stay available. Cancel leaves both flags False.
Imports globalsStuff
Public Class frmDisplayList3Col

    ''' <summary>
    ''' Read by the caller after the form hides. retOk is set only by a pick, and retRefresh only by
    ''' the refresh button.
    ''' </summary>
    Public retOk As Boolean = False
    Public retRefresh As Boolean = False
    Public ret_Code As String = ""
    Public ret_Desc As String = ""


    ''' <summary>
    ''' If several rows are selected, the last one's values win. If none is selected, the fields
    ''' keep their earlier values but retOk is still set.
    ''' </summary>
    Sub Selected()
        For Each selectedItem As ListViewItem In ListViewBox.SelectedItems
            ret_Code = selectedItem.SubItems(0).Text
            ret_Desc = selectedItem.SubItems(1).Text
        Next
        retOk = True
        Me.Hide()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Selected()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub

    Private Sub ListViewBox_DoubleClick(sender As Object, e As EventArgs) Handles ListViewBox.DoubleClick
        Selected()
    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewBox.SelectedIndexChanged
        ' OK is enabled on any selection change, including one that clears the selection.
        Button1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer disables itself first, so focusing the list and selecting the first row happen
        ' only on the first tick.
        Timer1.Enabled = False
        With ListViewBox
            .Focus()
            If .Items.Count > 0 Then
                .Items(0).Selected = True
            End If
        End With
    End Sub

    Private Sub frmDisplayList3Col_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' A width of -1 or less only renames the header and keeps the current width.
    ''' </summary>
    Public Sub SetColWidth(Col As Int32, Name As String, Optional Width As Int64 = -1)
        If Width > -1 Then
            ListViewBox.Columns(Col).Width = Width
        End If
        ListViewBox.Columns(Col).Text = Name
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MsgBox("In order to offer premium performance, WelneNex caches this data.  WelneNex will REFRESH this data.", MsgBoxStyle.Information, ApplicationName)
        retRefresh = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Shows the refresh button so the user can ask the caller to reload the cached list.
    ''' </summary>
    Public Sub enableRefresh()
        Button3.Visible = True
    End Sub
End Class
