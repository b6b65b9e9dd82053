''' <summary>
''' Asks for a folder; ret holds the folder picked, or "" when the user cancels.
''' </summary>
Public Class frmFindFolder
    Public ret As String = ""

    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        Dim fldr As New FolderBrowserDialog
        fldr.Description = LabelPrompt.Text
        If TextFolder.Text <> "" Then fldr.SelectedPath = TextFolder.Text
        If fldr.ShowDialog(Me) = DialogResult.OK Then TextFolder.Text = fldr.SelectedPath
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ret = Trim(TextFolder.Text)
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ret = ""
        Me.Close()
    End Sub
End Class
