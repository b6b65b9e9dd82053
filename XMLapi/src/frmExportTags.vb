''' <summary>
''' Dialog for picking export categories, each a checkbox tied to one letter: showOptions hides the
''' boxes whose letter is absent from its argument, and closing leaves the public ret holding the
''' ticked letters, or an empty string on cancel.
''' </summary>
Public Class frmExportTags
    Public ret As String = ""

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ret = ""
        ' Letters are appended in the fixed order C, T, N, A, S, so ticking the first and last
        ' boxes gives "CS".
        If chkCust.Checked = True Then ret &= "C"
        If chkTrans.Checked = True Then ret &= "T"
        If chkNom.Checked = True Then ret &= "N"
        If chkAdj.Checked = True Then ret &= "A"
        If chkSupp.Checked = True Then ret &= "S"
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ret = ""
        Me.Close()
    End Sub


    Public Sub showOptions(Options As String)
        If Options.Contains("C") = False Then chkCust.Visible = False
        If Options.Contains("T") = False Then chkTrans.Visible = False
        If Options.Contains("N") = False Then chkNom.Visible = False
        If Options.Contains("A") = False Then chkAdj.Visible = False
        If Options.Contains("S") = False Then chkSupp.Visible = False
    End Sub
End Class
