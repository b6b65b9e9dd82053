''' <summary>
''' Collects and stores registration details in per-user settings under "GARDETIA"/"reg". The form
''' reloads the saved values on load, and the button saves them back. ValidateStuff runs on load and
''' whenever the company or email text changes, and enables Button1 only when both checks pass. Name
''' and phone are never checked.
''' </summary>
Public Class frmNorvoTroServerRegisteration

    Private Sub frmNorvoTroServerRegisteration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InpCompany.Text = GetSetting("GARDETIA", "reg", "InpCompany", "")
        InpCustomerName.Text = GetSetting("GARDETIA", "reg", "InpCustomerName", "")
        InpEmail.Text = GetSetting("GARDETIA", "reg", "InpEmail", "")
        InpPhone.Text = GetSetting("GARDETIA", "reg", "InpPhone", "")
        ValidateStuff()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SaveSetting("GARDETIA", "reg", "InpCompany", InpCompany.Text)
        SaveSetting("GARDETIA", "reg", "InpCustomerName", InpCustomerName.Text)
        SaveSetting("GARDETIA", "reg", "InpEmail", InpEmail.Text)
        SaveSetting("GARDETIA", "reg", "InpPhone", InpPhone.Text)
        ' Hiding rather than closing keeps this form instance and its entered values alive.
        Me.Hide()
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Public Sub ValidateStuff()
#Enable Warning IDE1006 ' Naming Styles
        ' Resetting first lets each call start from a passing state.
        InpValidateMessage.Visible = False
        Button1.Enabled = True
        If Len(InpCompany.Text) < 12 Then
            InpValidateMessage.Text = "Comany name must be at least 12 characters long"
            InpValidateMessage.Visible = True
            Button1.Enabled = False
        End If
        ' An empty email is accepted. When both checks fail, the email message overwrites the
        ' company one.
        If Len(InpEmail.Text) > 0 Then
            ' InStr returns 0 when absent, so "a@b" fails for lacking a dot. Character order isn't
            ' checked, so "a.b@c" passes.
            If InStr(InpEmail.Text, "@") = 0 Or InStr(InpEmail.Text, ".") = 0 Then
                InpValidateMessage.Text = "e-mail address is invalid"
                InpValidateMessage.Visible = True
                Button1.Enabled = False
            End If
        End If
    End Sub

    Private Sub InpCompany_TextChanged(sender As Object, e As EventArgs) Handles InpCompany.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpEmail_TextChanged(sender As Object, e As EventArgs) Handles InpEmail.TextChanged
        ValidateStuff()
    End Sub
End Class
