' A dialog that reports its result in ret: confirming sets "OK" and hides the form, while
' cancelling sets "Cancel".
Imports System.Drawing.Printing
Public Class frmPrint
  Public ret As String
  Public CheckEmailFlg As Boolean = False
  Public CheckPrintFlg As Boolean = False
  Public SagePrint As SageLine50Print

  Public Sub populateData(_SagePrint As SageLine50Print)

  End Sub

  Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
    ' A blank manual address skips validation; an invalid one shows an error and returns with ret
    ' unchanged.
    If TextManualEmail.Text <> "" Then
      If Not Globals.Tools.Mail.IsValidEmail(TextManualEmail.Text, False) Then
        MsgBox("Manual e-mail address is invalid...", vbCritical, Globals.ApplicationName)
        Exit Sub
      End If
    End If


    ret = "OK"
    ' Hide, unlike Close, leaves the form undisposed, so ret stays readable.
    Me.Hide()
  End Sub

  Public Class emailList
    ''' <summary>
    ''' These fields have no declared type, so they are Object, initialised to empty strings.
    ''' </summary>
    Public name = ""
    Public email = ""
    Public selected As Boolean = False
  End Class

  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
    ret = "Cancel"
  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Dim errMsg As String = ""
  End Sub

  Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
    Globals.windowManager.DoHelpInSettings("Sage50Trans:Print")
  End Sub
End Class
