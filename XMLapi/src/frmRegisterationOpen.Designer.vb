<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegisterationOpen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelReseller = New System.Windows.Forms.Label()
        Me.ReqPassword = New System.Windows.Forms.Label()
        Me.ReqPhone = New System.Windows.Forms.Label()
        Me.ReqEmail = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.InpPromo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.InpPassword2 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.InpPassword1 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.InpSurname = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.InpPhone = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.InpEmail = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.InpFirst = New System.Windows.Forms.TextBox()
        Me.ReqContact = New System.Windows.Forms.Label()
        Me.ReqComanyName = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.InpCompany = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.InpSendMe = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'LabelReseller
        '
        Me.LabelReseller.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelReseller.ForeColor = System.Drawing.Color.Red
        Me.LabelReseller.Location = New System.Drawing.Point(81, 523)
        Me.LabelReseller.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelReseller.Name = "LabelReseller"
        Me.LabelReseller.Size = New System.Drawing.Size(676, 45)
        Me.LabelReseller.TabIndex = 69
        Me.LabelReseller.Text = "csffsa"
        Me.LabelReseller.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelReseller.Visible = False
        '
        'ReqPassword
        '
        Me.ReqPassword.AutoSize = True
        Me.ReqPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReqPassword.ForeColor = System.Drawing.Color.Red
        Me.ReqPassword.Location = New System.Drawing.Point(528, 331)
        Me.ReqPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ReqPassword.Name = "ReqPassword"
        Me.ReqPassword.Size = New System.Drawing.Size(84, 20)
        Me.ReqPassword.TabIndex = 68
        Me.ReqPassword.Text = "Required"
        Me.ReqPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ReqPhone
        '
        Me.ReqPhone.AutoSize = True
        Me.ReqPhone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReqPhone.ForeColor = System.Drawing.Color.Red
        Me.ReqPhone.Location = New System.Drawing.Point(652, 245)
        Me.ReqPhone.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ReqPhone.Name = "ReqPhone"
        Me.ReqPhone.Size = New System.Drawing.Size(84, 20)
        Me.ReqPhone.TabIndex = 67
        Me.ReqPhone.Text = "Required"
        Me.ReqPhone.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ReqEmail
        '
        Me.ReqEmail.AutoSize = True
        Me.ReqEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReqEmail.ForeColor = System.Drawing.Color.Red
        Me.ReqEmail.Location = New System.Drawing.Point(652, 205)
        Me.ReqEmail.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ReqEmail.Name = "ReqEmail"
        Me.ReqEmail.Size = New System.Drawing.Size(84, 20)
        Me.ReqEmail.TabIndex = 66
        Me.ReqEmail.Text = "Required"
        Me.ReqEmail.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(528, 488)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(138, 31)
        Me.Button2.TabIndex = 65
        Me.Button2.Text = "Check Code"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(24, 418)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(770, 65)
        Me.Label13.TabIndex = 64
        Me.Label13.Text = "If  your reseller has given you a discount code, enter it below, and press [Check" &
    "]"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(252, 492)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(118, 20)
        Me.Label5.TabIndex = 63
        Me.Label5.Text = "Promo Code:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'InpPromo
        '
        Me.InpPromo.Location = New System.Drawing.Point(380, 488)
        Me.InpPromo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpPromo.MaxLength = 20
        Me.InpPromo.Name = "InpPromo"
        Me.InpPromo.Size = New System.Drawing.Size(138, 26)
        Me.InpPromo.TabIndex = 62
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 14)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(732, 42)
        Me.Label1.TabIndex = 61
        Me.Label1.Text = "Please enter information to open an account:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(276, 371)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(97, 20)
        Me.Label12.TabIndex = 60
        Me.Label12.Text = "Password:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpPassword2
        '
        Me.InpPassword2.Location = New System.Drawing.Point(380, 366)
        Me.InpPassword2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpPassword2.MaxLength = 20
        Me.InpPassword2.Name = "InpPassword2"
        Me.InpPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.InpPassword2.Size = New System.Drawing.Size(138, 26)
        Me.InpPassword2.TabIndex = 59
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(276, 331)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(97, 20)
        Me.Label11.TabIndex = 58
        Me.Label11.Text = "Password:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpPassword1
        '
        Me.InpPassword1.Location = New System.Drawing.Point(380, 326)
        Me.InpPassword1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpPassword1.MaxLength = 20
        Me.InpPassword1.Name = "InpPassword1"
        Me.InpPassword1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.InpPassword1.Size = New System.Drawing.Size(138, 26)
        Me.InpPassword1.TabIndex = 57
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(399, 166)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(89, 20)
        Me.Label10.TabIndex = 56
        Me.Label10.Text = "Surname:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'InpSurname
        '
        Me.InpSurname.Location = New System.Drawing.Point(498, 160)
        Me.InpSurname.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpSurname.MaxLength = 20
        Me.InpSurname.Name = "InpSurname"
        Me.InpSurname.Size = New System.Drawing.Size(144, 26)
        Me.InpSurname.TabIndex = 44
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Red
        Me.Label9.Location = New System.Drawing.Point(94, 652)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(676, 68)
        Me.Label9.TabIndex = 55
        Me.Label9.Text = "Please enter sensible data, else you may have to uninstall and reinstalling when " &
    "purchasing"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(81, 245)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 20)
        Me.Label8.TabIndex = 54
        Me.Label8.Text = "Phone:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpPhone
        '
        Me.InpPhone.Location = New System.Drawing.Point(237, 240)
        Me.InpPhone.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpPhone.MaxLength = 20
        Me.InpPhone.Name = "InpPhone"
        Me.InpPhone.Size = New System.Drawing.Size(404, 26)
        Me.InpPhone.TabIndex = 48
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(81, 205)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 20)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "e-mail:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpEmail
        '
        Me.InpEmail.Location = New System.Drawing.Point(237, 200)
        Me.InpEmail.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpEmail.MaxLength = 100
        Me.InpEmail.Name = "InpEmail"
        Me.InpEmail.Size = New System.Drawing.Size(404, 26)
        Me.InpEmail.TabIndex = 46
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(81, 165)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(134, 20)
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "Contact Name:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpFirst
        '
        Me.InpFirst.Location = New System.Drawing.Point(237, 160)
        Me.InpFirst.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpFirst.MaxLength = 20
        Me.InpFirst.Name = "InpFirst"
        Me.InpFirst.Size = New System.Drawing.Size(138, 26)
        Me.InpFirst.TabIndex = 43
        '
        'ReqContact
        '
        Me.ReqContact.AutoSize = True
        Me.ReqContact.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReqContact.ForeColor = System.Drawing.Color.Red
        Me.ReqContact.Location = New System.Drawing.Point(652, 165)
        Me.ReqContact.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ReqContact.Name = "ReqContact"
        Me.ReqContact.Size = New System.Drawing.Size(84, 20)
        Me.ReqContact.TabIndex = 51
        Me.ReqContact.Text = "Required"
        Me.ReqContact.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ReqComanyName
        '
        Me.ReqComanyName.AutoSize = True
        Me.ReqComanyName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReqComanyName.ForeColor = System.Drawing.Color.Red
        Me.ReqComanyName.Location = New System.Drawing.Point(652, 65)
        Me.ReqComanyName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ReqComanyName.Name = "ReqComanyName"
        Me.ReqComanyName.Size = New System.Drawing.Size(84, 20)
        Me.ReqComanyName.TabIndex = 50
        Me.ReqComanyName.Text = "Required"
        Me.ReqComanyName.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ReqComanyName.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(81, 65)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(146, 20)
        Me.Label3.TabIndex = 47
        Me.Label3.Text = "Company Name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpCompany
        '
        Me.InpCompany.Location = New System.Drawing.Point(237, 60)
        Me.InpCompany.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpCompany.MaxLength = 100
        Me.InpCompany.Name = "InpCompany"
        Me.InpCompany.Size = New System.Drawing.Size(404, 26)
        Me.InpCompany.TabIndex = 42
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(63, 120)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(595, 20)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "To enable us to contact, about unlock and updates, please enter information below" &
    ":"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(348, 580)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(171, 54)
        Me.Button1.TabIndex = 49
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'InpSendMe
        '
        Me.InpSendMe.AutoSize = True
        Me.InpSendMe.Checked = True
        Me.InpSendMe.CheckState = System.Windows.Forms.CheckState.Checked
        Me.InpSendMe.Location = New System.Drawing.Point(237, 280)
        Me.InpSendMe.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.InpSendMe.Name = "InpSendMe"
        Me.InpSendMe.Size = New System.Drawing.Size(412, 24)
        Me.InpSendMe.TabIndex = 70
        Me.InpSendMe.Text = "Keep me informed of Help, Tips and Product updates."
        Me.InpSendMe.UseVisualStyleBackColor = True
        '
        'frmRegisterationOpen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(824, 734)
        Me.ControlBox = False
        Me.Controls.Add(Me.InpSendMe)
        Me.Controls.Add(Me.LabelReseller)
        Me.Controls.Add(Me.ReqPassword)
        Me.Controls.Add(Me.ReqPhone)
        Me.Controls.Add(Me.ReqEmail)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.InpPromo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.InpPassword2)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.InpPassword1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.InpSurname)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.InpPhone)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.InpEmail)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.InpFirst)
        Me.Controls.Add(Me.ReqContact)
        Me.Controls.Add(Me.ReqComanyName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.InpCompany)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmRegisterationOpen"
        Me.Text = "Open an Account to use software"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelReseller As Label
    Friend WithEvents ReqPassword As Label
    Friend WithEvents ReqPhone As Label
    Friend WithEvents ReqEmail As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents Label13 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents InpPromo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents InpPassword2 As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents InpPassword1 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents InpSurname As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents InpPhone As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents InpEmail As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents InpFirst As TextBox
    Friend WithEvents ReqContact As Label
    Friend WithEvents ReqComanyName As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents InpCompany As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents InpSendMe As CheckBox
End Class
