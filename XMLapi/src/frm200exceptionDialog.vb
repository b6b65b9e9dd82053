''' <summary>
''' Choice dialog with four buttons: each click stores that button's code (1 to 4) in ret and hides
''' the form, which ends a modal showing and leaves the form undisposed, so ret can be read
''' afterwards.
''' </summary>
Public Class frm200exceptionDialog
    ''' <summary>
    ''' Starts at 1, the same code as Button1; it is not reset when the form is shown again, so it
    ''' keeps the last button's code.
    ''' </summary>
    Public ret As Long = 1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ret = 1
        Me.Hide()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ret = 2
        Me.Hide()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ret = 3
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ret = 4
        Me.Hide()
    End Sub

    Private Sub frm200exceptionDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
