' Copies setting values between variables and form controls in either direction, so one call
' sequence can both fill a form and save it.
Imports System.Windows.Forms

Public Class xmlSettingsClass


    Public Sub New()
    End Sub

    ''' <summary>
    ''' A True saveFlg writes the control's value back through the ByRef variable; False loads the
    ''' variable into the control.
    ''' </summary>
    Public Sub setGetAttribute(saveFlg As Boolean, ByRef t As String, txtBox As TextBox)
        If saveFlg Then
            t = txtBox.Text
        Else
            txtBox.Text = t
        End If

    End Sub

    Public Sub setGetAttribute(saveFlg As Boolean, ByRef t As Boolean, chkBox As CheckBox)
        If saveFlg Then
            t = chkBox.Checked
        Else
            chkBox.Checked = t
        End If
    End Sub

End Class
