<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.txtRegistration = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.send_errors = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.close_between_hour_end = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ImportAutomatically = New System.Windows.Forms.CheckBox()
        Me.DeleteImportedFiles = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.XMLFilePath = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.close_between_hour_start = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.bymail_password = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.bymail_username = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.bymail_folder = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.bymail_incoming_port = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.bymail_delete_message = New System.Windows.Forms.CheckBox()
        Me.bymail_incoming_server = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.bymail_do_every_x_mins = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.CheckBoxSSH = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.SFTPfolder = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SFTPPassword = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SFTPUserName = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.HostName = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Port = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.do_every_x_mins = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DebugMode = New System.Windows.Forms.CheckBox()
        Me.LeaveImportedFiles = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtemail_product_id = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtemail_company_id = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.cacheXmins = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.ImportedConformationChk = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(443, 635)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label50)
        Me.TabPage1.Controls.Add(Me.Button8)
        Me.TabPage1.Controls.Add(Me.Button9)
        Me.TabPage1.Controls.Add(Me.txtRegistration)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.Label49)
        Me.TabPage1.Controls.Add(Me.txtPassword)
        Me.TabPage1.Controls.Add(Me.Label48)
        Me.TabPage1.Controls.Add(Me.txtUserName)
        Me.TabPage1.Controls.Add(Me.Label47)
        Me.TabPage1.Controls.Add(Me.Button7)
        Me.TabPage1.Controls.Add(Me.Label42)
        Me.TabPage1.Controls.Add(Me.Label39)
        Me.TabPage1.Controls.Add(Me.send_errors)
        Me.TabPage1.Controls.Add(Me.Label41)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.close_between_hour_end)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.ImportAutomatically)
        Me.TabPage1.Controls.Add(Me.DeleteImportedFiles)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.XMLFilePath)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.close_between_hour_start)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtCompany)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(435, 609)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(6, 177)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(79, 13)
        Me.Label50.TabIndex = 52
        Me.Label50.Text = "Registration:"
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.Location = New System.Drawing.Point(222, 248)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(193, 30)
        Me.Button8.TabIndex = 51
        Me.Button8.Text = "View Your Account and Billing"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(18, 248)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(193, 30)
        Me.Button9.TabIndex = 50
        Me.Button9.Text = "Refresh Registration"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'txtRegistration
        '
        Me.txtRegistration.Location = New System.Drawing.Point(3, 193)
        Me.txtRegistration.Name = "txtRegistration"
        Me.txtRegistration.Size = New System.Drawing.Size(419, 53)
        Me.txtRegistration.TabIndex = 49
        Me.txtRegistration.Text = "5 User Pro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V6.7.0 working with Sage Line 50 V21" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtRegistration.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(6, 282)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(132, 13)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "From Import Directory:"
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(24, 135)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(372, 55)
        Me.Label49.TabIndex = 47
        Me.Label49.Text = "IMPORTANT: You must setup a user for WelneNex XML API to use in Sage 50, that NO" & _
    " one else will use, else errors will occur, IN ALL SAGE 50 COMPANIES IDENTICAL"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Label49.Visible = False
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(211, 112)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(148, 20)
        Me.txtPassword.TabIndex = 46
        Me.txtPassword.Visible = False
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(208, 96)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(56, 13)
        Me.Label48.TabIndex = 45
        Me.Label48.Text = "Password:"
        Me.Label48.Visible = False
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(57, 112)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(148, 20)
        Me.txtUserName.TabIndex = 44
        Me.txtUserName.Visible = False
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(54, 96)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(58, 13)
        Me.Label47.TabIndex = 43
        Me.Label47.Text = "Username:"
        Me.Label47.Visible = False
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(324, 574)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 23)
        Me.Button7.TabIndex = 42
        Me.Button7.Text = "Test Send"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(6, 483)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(49, 13)
        Me.Label42.TabIndex = 28
        Me.Label42.Text = "If error:"
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(24, 541)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(372, 46)
        Me.Label39.TabIndex = 27
        Me.Label39.Text = "e-mail is sent Sage rejects the transaction due to wrong coding.  Once setup this " & _
    "should never happen.  Can be more than one person, use "";"" to delimit them"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'send_errors
        '
        Me.send_errors.Location = New System.Drawing.Point(24, 520)
        Me.send_errors.Name = "send_errors"
        Me.send_errors.Size = New System.Drawing.Size(372, 20)
        Me.send_errors.TabIndex = 26
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(21, 504)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(92, 13)
        Me.Label41.TabIndex = 25
        Me.Label41.Text = "Send message to:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(6, 365)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(95, 13)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "How and when:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(120, 13)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "into Sage Company:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(118, 441)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(167, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "don't run during backup times, etc"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(296, 423)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(63, 13)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "hrs (8 to 22)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(213, 420)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(19, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "to:"
        '
        'close_between_hour_end
        '
        Me.close_between_hour_end.Location = New System.Drawing.Point(238, 418)
        Me.close_between_hour_end.Name = "close_between_hour_end"
        Me.close_between_hour_end.Size = New System.Drawing.Size(50, 20)
        Me.close_between_hour_end.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(118, 401)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(197, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "else wait for user to press [Import] button"
        '
        'ImportAutomatically
        '
        Me.ImportAutomatically.AutoSize = True
        Me.ImportAutomatically.Location = New System.Drawing.Point(27, 384)
        Me.ImportAutomatically.Name = "ImportAutomatically"
        Me.ImportAutomatically.Size = New System.Drawing.Size(406, 17)
        Me.ImportAutomatically.TabIndex = 13
        Me.ImportAutomatically.Text = "Automatically import files when hit XML import directory (but wait 1 min on startu" & _
    "p)"
        Me.ImportAutomatically.UseVisualStyleBackColor = True
        '
        'DeleteImportedFiles
        '
        Me.DeleteImportedFiles.AutoSize = True
        Me.DeleteImportedFiles.Location = New System.Drawing.Point(27, 461)
        Me.DeleteImportedFiles.Name = "DeleteImportedFiles"
        Me.DeleteImportedFiles.Size = New System.Drawing.Size(316, 17)
        Me.DeleteImportedFiles.TabIndex = 11
        Me.DeleteImportedFiles.Text = "Delete imported files, else move to ImportedXML sub directory"
        Me.DeleteImportedFiles.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(27, 335)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(288, 33)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Sub diectories are created automatically for Logs, FailedXML,ImportedXML and Inhib" & _
    "it"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(324, 332)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Select"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'XMLFilePath
        '
        Me.XMLFilePath.Location = New System.Drawing.Point(27, 312)
        Me.XMLFilePath.Name = "XMLFilePath"
        Me.XMLFilePath.Size = New System.Drawing.Size(372, 20)
        Me.XMLFilePath.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 296)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(231, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Check the following path for XML files to import:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(27, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(372, 33)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Sage Company code to import into.  Can be overiden by specifing <CompanyCode> in X" & _
    "ML "
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(324, 17)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Select"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'close_between_hour_start
        '
        Me.close_between_hour_start.Location = New System.Drawing.Point(157, 418)
        Me.close_between_hour_start.Name = "close_between_hour_start"
        Me.close_between_hour_start.Size = New System.Drawing.Size(50, 20)
        Me.close_between_hour_start.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(77, 420)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Run between:"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(30, 40)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(369, 20)
        Me.txtCompany.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Company Code:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label52)
        Me.TabPage2.Controls.Add(Me.Label51)
        Me.TabPage2.Controls.Add(Me.Button5)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.bymail_password)
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.bymail_username)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.bymail_folder)
        Me.TabPage2.Controls.Add(Me.Label29)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.bymail_incoming_port)
        Me.TabPage2.Controls.Add(Me.Label23)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.bymail_delete_message)
        Me.TabPage2.Controls.Add(Me.bymail_incoming_server)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.bymail_do_every_x_mins)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(435, 609)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Get from e-mail"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(25, 514)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(372, 61)
        Me.Label52.TabIndex = 43
        Me.Label52.Text = "Tip: Emails are read and written as YYYYMMDD_HHMMSS_1_SUBJECT.xml files in the IN " & _
    "directory for import.   Thus you can identify them by subject , so encode ACCOUNT" & _
    "_REF or something similar."
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(25, 161)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(372, 27)
        Me.Label51.TabIndex = 42
        Me.Label51.Text = "Security Tip: Use a subfolder and apply rules to filter your emails for a specifi" & _
    "c incoming address or contains a password in comment."
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(292, 338)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(105, 23)
        Me.Button5.TabIndex = 41
        Me.Button5.Text = "Test Get Mail"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(8, 7)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(173, 13)
        Me.Label20.TabIndex = 40
        Me.Label20.Text = "Get from IMAPI mail account:"
        '
        'bymail_password
        '
        Me.bymail_password.Location = New System.Drawing.Point(25, 263)
        Me.bymail_password.Name = "bymail_password"
        Me.bymail_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.bymail_password.Size = New System.Drawing.Size(372, 20)
        Me.bymail_password.TabIndex = 37
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(22, 247)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(56, 13)
        Me.Label31.TabIndex = 36
        Me.Label31.Text = "Password:"
        '
        'bymail_username
        '
        Me.bymail_username.Location = New System.Drawing.Point(25, 217)
        Me.bymail_username.Name = "bymail_username"
        Me.bymail_username.Size = New System.Drawing.Size(372, 20)
        Me.bymail_username.TabIndex = 35
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(22, 201)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(186, 13)
        Me.Label30.TabIndex = 34
        Me.Label30.Text = "Login e-mail Address (xxx@gmail.com)"
        '
        'bymail_folder
        '
        Me.bymail_folder.Location = New System.Drawing.Point(25, 138)
        Me.bymail_folder.Name = "bymail_folder"
        Me.bymail_folder.Size = New System.Drawing.Size(372, 20)
        Me.bymail_folder.TabIndex = 33
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(22, 122)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(90, 13)
        Me.Label29.TabIndex = 32
        Me.Label29.Text = "Sub folder (Inbox)"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(243, 100)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(58, 13)
        Me.Label28.TabIndex = 31
        Me.Label28.Text = "gmail (993)"
        '
        'bymail_incoming_port
        '
        Me.bymail_incoming_port.Location = New System.Drawing.Point(187, 97)
        Me.bymail_incoming_port.Name = "bymail_incoming_port"
        Me.bymail_incoming_port.Size = New System.Drawing.Size(50, 20)
        Me.bymail_incoming_port.TabIndex = 30
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(144, 100)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(29, 13)
        Me.Label23.TabIndex = 29
        Me.Label23.Text = "Port:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(243, 31)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(94, 13)
        Me.Label22.TabIndex = 28
        Me.Label22.Text = "mins (0 = disabled)"
        '
        'bymail_delete_message
        '
        Me.bymail_delete_message.AutoSize = True
        Me.bymail_delete_message.Location = New System.Drawing.Point(90, 305)
        Me.bymail_delete_message.Name = "bymail_delete_message"
        Me.bymail_delete_message.Size = New System.Drawing.Size(247, 17)
        Me.bymail_delete_message.TabIndex = 25
        Me.bymail_delete_message.Text = "Delete message after download (Off for testing)"
        Me.bymail_delete_message.UseVisualStyleBackColor = True
        '
        'bymail_incoming_server
        '
        Me.bymail_incoming_server.Location = New System.Drawing.Point(25, 71)
        Me.bymail_incoming_server.Name = "bymail_incoming_server"
        Me.bymail_incoming_server.Size = New System.Drawing.Size(372, 20)
        Me.bymail_incoming_server.TabIndex = 23
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(22, 55)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(248, 13)
        Me.Label15.TabIndex = 22
        Me.Label15.Text = "IMAPI Server (imap.gmail.com)  must have SSL ON"
        '
        'bymail_do_every_x_mins
        '
        Me.bymail_do_every_x_mins.Location = New System.Drawing.Point(187, 29)
        Me.bymail_do_every_x_mins.Name = "bymail_do_every_x_mins"
        Me.bymail_do_every_x_mins.Size = New System.Drawing.Size(50, 20)
        Me.bymail_do_every_x_mins.TabIndex = 21
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(111, 31)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(70, 13)
        Me.Label16.TabIndex = 20
        Me.Label16.Text = "Check every:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Button12)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.CheckBoxSSH)
        Me.TabPage3.Controls.Add(Me.Button6)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.SFTPfolder)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.SFTPPassword)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.SFTPUserName)
        Me.TabPage3.Controls.Add(Me.Label33)
        Me.TabPage3.Controls.Add(Me.HostName)
        Me.TabPage3.Controls.Add(Me.Label35)
        Me.TabPage3.Controls.Add(Me.Port)
        Me.TabPage3.Controls.Add(Me.Label36)
        Me.TabPage3.Controls.Add(Me.Label40)
        Me.TabPage3.Controls.Add(Me.Label37)
        Me.TabPage3.Controls.Add(Me.do_every_x_mins)
        Me.TabPage3.Controls.Add(Me.Label38)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(435, 609)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Get From SFTP"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(286, 172)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(106, 23)
        Me.Button12.TabIndex = 63
        Me.Button12.Text = "SFTP Help"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(17, 54)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(102, 13)
        Me.Label14.TabIndex = 62
        Me.Label14.Text = "Run SFTP Program:"
        '
        'CheckBoxSSH
        '
        Me.CheckBoxSSH.AutoSize = True
        Me.CheckBoxSSH.Location = New System.Drawing.Point(151, 265)
        Me.CheckBoxSSH.Name = "CheckBoxSSH"
        Me.CheckBoxSSH.Size = New System.Drawing.Size(112, 17)
        Me.CheckBoxSSH.TabIndex = 60
        Me.CheckBoxSSH.Text = "Use SSH Protocol"
        Me.CheckBoxSSH.UseVisualStyleBackColor = True
        Me.CheckBoxSSH.Visible = False
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(286, 143)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(106, 23)
        Me.Button6.TabIndex = 59
        Me.Button6.Text = "Test Get Files"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(8, 7)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(139, 13)
        Me.Label21.TabIndex = 58
        Me.Label21.Text = "Get file from SFTP site:"
        '
        'SFTPfolder
        '
        Me.SFTPfolder.Location = New System.Drawing.Point(20, 336)
        Me.SFTPfolder.Name = "SFTPfolder"
        Me.SFTPfolder.Size = New System.Drawing.Size(372, 20)
        Me.SFTPfolder.TabIndex = 57
        Me.SFTPfolder.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(17, 320)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(83, 13)
        Me.Label12.TabIndex = 56
        Me.Label12.Text = "Folder (/ or /in/)"
        Me.Label12.Visible = False
        '
        'SFTPPassword
        '
        Me.SFTPPassword.Location = New System.Drawing.Point(20, 293)
        Me.SFTPPassword.Name = "SFTPPassword"
        Me.SFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SFTPPassword.Size = New System.Drawing.Size(372, 20)
        Me.SFTPPassword.TabIndex = 55
        Me.SFTPPassword.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(17, 277)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 13)
        Me.Label13.TabIndex = 54
        Me.Label13.Text = "Password:"
        Me.Label13.Visible = False
        '
        'SFTPUserName
        '
        Me.SFTPUserName.Location = New System.Drawing.Point(20, 117)
        Me.SFTPUserName.Name = "SFTPUserName"
        Me.SFTPUserName.Size = New System.Drawing.Size(372, 20)
        Me.SFTPUserName.TabIndex = 53
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(16, 101)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(39, 13)
        Me.Label33.TabIndex = 52
        Me.Label33.Text = "Parms:"
        '
        'HostName
        '
        Me.HostName.Location = New System.Drawing.Point(20, 70)
        Me.HostName.Name = "HostName"
        Me.HostName.Size = New System.Drawing.Size(372, 20)
        Me.HostName.TabIndex = 51
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(238, 242)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(25, 13)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "(22)"
        Me.Label35.Visible = False
        '
        'Port
        '
        Me.Port.Location = New System.Drawing.Point(182, 239)
        Me.Port.Name = "Port"
        Me.Port.Size = New System.Drawing.Size(50, 20)
        Me.Port.TabIndex = 48
        Me.Port.Visible = False
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(139, 242)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(29, 13)
        Me.Label36.TabIndex = 47
        Me.Label36.Text = "Port:"
        Me.Label36.Visible = False
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(106, 28)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(70, 13)
        Me.Label40.TabIndex = 40
        Me.Label40.Text = "Check every:"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(238, 28)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(94, 13)
        Me.Label37.TabIndex = 46
        Me.Label37.Text = "mins (0 = disabled)"
        '
        'do_every_x_mins
        '
        Me.do_every_x_mins.Location = New System.Drawing.Point(182, 26)
        Me.do_every_x_mins.Name = "do_every_x_mins"
        Me.do_every_x_mins.Size = New System.Drawing.Size(50, 20)
        Me.do_every_x_mins.TabIndex = 41
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(20, 359)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(372, 46)
        Me.Label38.TabIndex = 44
        Me.Label38.Text = Global.Microsoft.VisualBasic.ChrW(9) & Global.Microsoft.VisualBasic.ChrW(9) & "Anything with this prefix will be moved, with subject as name (SO MAKE UNIQUE)"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Label38.Visible = False
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ImportedConformationChk)
        Me.TabPage4.Controls.Add(Me.Label32)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.DebugMode)
        Me.TabPage4.Controls.Add(Me.LeaveImportedFiles)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.Label27)
        Me.TabPage4.Controls.Add(Me.txtemail_product_id)
        Me.TabPage4.Controls.Add(Me.Label25)
        Me.TabPage4.Controls.Add(Me.Label24)
        Me.TabPage4.Controls.Add(Me.txtemail_company_id)
        Me.TabPage4.Controls.Add(Me.Label26)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(435, 609)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Sundry"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, 179)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 62
        Me.Label6.Text = "Debugging:"
        '
        'DebugMode
        '
        Me.DebugMode.AutoSize = True
        Me.DebugMode.Location = New System.Drawing.Point(34, 223)
        Me.DebugMode.Name = "DebugMode"
        Me.DebugMode.Size = New System.Drawing.Size(296, 17)
        Me.DebugMode.TabIndex = 61
        Me.DebugMode.Text = "Debug Mode, will give a message ever error encountered"
        Me.DebugMode.UseVisualStyleBackColor = True
        '
        'LeaveImportedFiles
        '
        Me.LeaveImportedFiles.AutoSize = True
        Me.LeaveImportedFiles.Location = New System.Drawing.Point(34, 200)
        Me.LeaveImportedFiles.Name = "LeaveImportedFiles"
        Me.LeaveImportedFiles.Size = New System.Drawing.Size(237, 17)
        Me.LeaveImportedFiles.TabIndex = 60
        Me.LeaveImportedFiles.Text = "Leave files in the IN directory for easy testing"
        Me.LeaveImportedFiles.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 59
        Me.Label5.Text = "If not running:"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(21, 125)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(372, 37)
        Me.Label27.TabIndex = 31
        Me.Label27.Text = "Note Gardetia sets the e-mail list, the above e-mail is used for program alerts 'Se" & _
    "t in table ""Software_not_Run_email"" and company in  ""Software_CompanyID"" Table"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtemail_product_id
        '
        Me.txtemail_product_id.Location = New System.Drawing.Point(157, 57)
        Me.txtemail_product_id.Name = "txtemail_product_id"
        Me.txtemail_product_id.Size = New System.Drawing.Size(123, 20)
        Me.txtemail_product_id.TabIndex = 30
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(61, 60)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(90, 13)
        Me.Label25.TabIndex = 29
        Me.Label25.Text = "email_product_id:"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(21, 88)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(372, 37)
        Me.Label24.TabIndex = 24
        Me.Label24.Text = "'if program does not contact our server, then email people when not worked for x h" & _
    "ours"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtemail_company_id
        '
        Me.txtemail_company_id.Location = New System.Drawing.Point(157, 31)
        Me.txtemail_company_id.Name = "txtemail_company_id"
        Me.txtemail_company_id.Size = New System.Drawing.Size(123, 20)
        Me.txtemail_company_id.TabIndex = 21
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(54, 34)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(97, 13)
        Me.Label26.TabIndex = 20
        Me.Label26.Text = "email_company_id:"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Label46)
        Me.TabPage5.Controls.Add(Me.Label43)
        Me.TabPage5.Controls.Add(Me.Label44)
        Me.TabPage5.Controls.Add(Me.Label45)
        Me.TabPage5.Controls.Add(Me.cacheXmins)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(435, 609)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Sage Standard/Extra Online"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(30, 64)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(372, 33)
        Me.Label46.TabIndex = 63
        Me.Label46.Text = "Cache items such as GL, Tax, Departments, Cost Centres, Additional charges for x " & _
    "mins to speed things up.  But not stock, or Accounts"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(9, 10)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(132, 13)
        Me.Label43.TabIndex = 62
        Me.Label43.Text = "Cache Static data for:"
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(136, 32)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(41, 13)
        Me.Label44.TabIndex = 59
        Me.Label44.Text = "Cache:"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(239, 31)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(94, 13)
        Me.Label45.TabIndex = 61
        Me.Label45.Text = "mins (0 = disabled)"
        '
        'cacheXmins
        '
        Me.cacheXmins.Location = New System.Drawing.Point(183, 29)
        Me.cacheXmins.Name = "cacheXmins"
        Me.cacheXmins.Size = New System.Drawing.Size(50, 20)
        Me.cacheXmins.TabIndex = 60
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(254, 653)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(117, 35)
        Me.Button3.TabIndex = 1
        Me.Button3.Text = "&OK"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(92, 653)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(117, 35)
        Me.Button4.TabIndex = 2
        Me.Button4.Text = "&Cancel"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Image = CType(resources.GetObject("Button10.Image"), System.Drawing.Image)
        Me.Button10.Location = New System.Drawing.Point(426, 2)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(26, 26)
        Me.Button10.TabIndex = 70
        Me.Button10.Text = "..."
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(13, 261)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(85, 13)
        Me.Label32.TabIndex = 63
        Me.Label32.Text = "Conformation:"
        '
        'ImportedConformationChk
        '
        Me.ImportedConformationChk.AutoSize = True
        Me.ImportedConformationChk.Location = New System.Drawing.Point(34, 295)
        Me.ImportedConformationChk.Name = "ImportedConformationChk"
        Me.ImportedConformationChk.Size = New System.Drawing.Size(373, 17)
        Me.ImportedConformationChk.TabIndex = 64
        Me.ImportedConformationChk.Text = "After import write transactions detail to ImportedConformation sub directory"
        Me.ImportedConformationChk.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 709)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "frmSettings"
        Me.Text = "frmSettings"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents XMLFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents close_between_hour_end As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ImportAutomatically As System.Windows.Forms.CheckBox
    Friend WithEvents DeleteImportedFiles As System.Windows.Forms.CheckBox
    Friend WithEvents close_between_hour_start As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents bymail_delete_message As System.Windows.Forms.CheckBox
    Friend WithEvents bymail_incoming_server As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents bymail_do_every_x_mins As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtemail_product_id As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtemail_company_id As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents bymail_password As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents bymail_username As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents bymail_folder As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents bymail_incoming_port As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents SFTPfolder As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents SFTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents SFTPUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents HostName As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Port As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents do_every_x_mins As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents send_errors As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents cacheXmins As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DebugMode As System.Windows.Forms.CheckBox
    Friend WithEvents LeaveImportedFiles As System.Windows.Forms.CheckBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents txtRegistration As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxSSH As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents ImportedConformationChk As CheckBox
    Friend WithEvents Label32 As Label
End Class
