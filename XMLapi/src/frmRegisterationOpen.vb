''' <summary>
''' Collects registration details and keeps Button1 disabled until the company, name, email, phone
''' and password fields pass length and format checks. The form's Load and most TextChanged handlers
''' rerun ValidateStuff, which resets every warning label and Button1 before re-testing, so the
''' button's state follows the latest text. Button2 checks a promo code through the registration
''' object and records the outcome in PromoValidated, which Button1 requires whenever a code has
''' been typed. Button1 writes each field back through a character filter and then hides the form.
''' </summary>
Public Class frmRegisterationOpen
    ''' <summary>
    ''' Must be assigned before Button2 is clicked, because Button2_Click calls CheckResellerCode on
    ''' it.
    ''' </summary>
    Public registration As zRegistrationV2

    Private Sub frmNorvoTroServerRegisteration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ValidateStuff()
    End Sub

    ''' <summary>
    ''' Set only in Button2_Click; editing InpPromo afterwards does not reset it.
    ''' </summary>
    Dim PromoValidated As Boolean = False
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' An empty promo field skips this check; any typed code blocks submission until Button2
        ' has accepted it.
        If InpPromo.Text <> "" Then
            If Not PromoValidated Then
                MsgBox("Please press [Check Code] button to check the promo code.", MsgBoxStyle.Information, ApplicationName)
                Exit Sub
            End If

        End If

        Dim Msg As String = ""

        ' The filtered result replaces each text box's contents; only the email call passes "@."
        ' as the second argument.
        InpCompany.Text = Tools.Text.ExtractChrsSpaceAndNumbers(InpCompany.Text, "", "")
        InpFirst.Text = Tools.Text.ExtractChrsSpaceAndNumbers(InpFirst.Text, "", "")
        InpSurname.Text = Tools.Text.ExtractChrsSpaceAndNumbers(InpSurname.Text, "", "")

        InpEmail.Text = Tools.Text.ExtractChrsSpaceAndNumbers(InpEmail.Text, "@.", "")
        InpPhone.Text = Tools.Text.ExtractChrsSpaceAndNumbers(InpPhone.Text, "", "")


        ' Hiding rather than closing leaves the form and its control values in place for later
        ' reads.
        Me.Hide()


    End Sub

    Public Sub ValidateStuff()
        ' Labels are hidden and Button1 enabled first; any failing check below disables it, so the
        ' button ends enabled only when every check passes.
        ReqContact.Visible = False
        Button1.Enabled = True

        ReqComanyName.Visible = False
        ReqContact.Visible = False
        ReqEmail.Visible = False
        ReqPassword.Visible = False

        ReqPhone.Visible = False

        ' Thresholds are minimum character counts: company 8, first name and surname 3 each, email
        ' 3, phone 5, password 8.
        If Len(InpCompany.Text) < 8 Then
            ReqComanyName.Text = "Required"
            ReqComanyName.Visible = True
            Button1.Enabled = False
        End If

        If Len(InpFirst.Text) < 3 Then
            ReqContact.Text = "Required"
            ReqContact.Visible = True
            Button1.Enabled = False
        End If
        If Len(InpSurname.Text) < 3 Then
            ReqContact.Text = "Required"
            ReqContact.Visible = True
            Button1.Enabled = False
        End If


        If Len(InpEmail.Text) > 0 Then
            If InStr(InpEmail.Text, "@") = 0 Or InStr(InpEmail.Text, ".") = 0 Then
                ReqEmail.Text = "Invalid"
                ReqEmail.Visible = True
                Button1.Enabled = False
            End If
        End If

        ' Runs after the format check, so short input overrides its message: "a@" lacks "." and is
        ' marked Invalid, then its length 2 turns the label into Required.
        If Len(InpEmail.Text) < 3 Then
            ReqEmail.Text = "Required"
            ReqEmail.Visible = True
            Button1.Enabled = False
        End If

        If Len(InpPhone.Text) < 5 Then
            ReqPhone.Text = "Required"
            ReqPhone.Visible = True
            Button1.Enabled = False
        End If

        If InpPassword1.Text <> InpPassword2.Text Then
            ReqPassword.Text = "Password must be the same"
            ReqPassword.Visible = True
            Button1.Enabled = False
        End If
        ' Passwords "abc" and "abd" differ, but this later length check replaces the mismatch
        ' message with the 8-character one.
        If Len(InpPassword1.Text) < 8 Then
            ReqPassword.Text = "Please enter password of 8 chars"
            ReqPassword.Visible = True
            Button1.Enabled = False
        End If


    End Sub

    Private Sub InpCompany_TextChanged(sender As Object, e As EventArgs) Handles InpCompany.TextChanged
        ValidateStuff()
    End Sub


    Private Sub InpEmail_TextChanged(sender As Object, e As EventArgs) Handles InpEmail.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpPhone_TextChanged(sender As Object, e As EventArgs) Handles InpPhone.TextChanged
        ValidateStuff()
    End Sub


    Private Sub InpSurname_TextChanged(sender As Object, e As EventArgs) Handles InpSurname.TextChanged
        ValidateStuff()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Output As String = ""
        ' Output holds the reseller text on success or the failure message otherwise; both paths
        ' show it in LabelReseller.
        Dim Result As Boolean = registration.CheckResellerCode(InpPromo.Text, Output)
        If Result Then
            MsgBox(Output, MsgBoxStyle.Information, "Check Promo code")
            LabelReseller.Text = "Reseller:" & Output
            LabelReseller.Visible = True
            PromoValidated = True

        Else
            LabelReseller.Visible = True
            LabelReseller.Text = Output
            PromoValidated = False
            MsgBox(Output, MsgBoxStyle.Critical, "Check Promo code")

        End If
    End Sub

    Private Sub InpPassword2_TextChanged(sender As Object, e As EventArgs) Handles InpPassword2.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpPassword1_TextChanged(sender As Object, e As EventArgs) Handles InpPassword1.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpFirst_TextChanged(sender As Object, e As EventArgs) Handles InpFirst.TextChanged
        ValidateStuff()
    End Sub

    Private Sub ReqContact_Click(sender As Object, e As EventArgs) Handles ReqContact.Click

    End Sub
End Class
