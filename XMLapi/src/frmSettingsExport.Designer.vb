<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsExport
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingsExport))
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.CheckBoxSSH = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.SFTPfolder = New System.Windows.Forms.TextBox()
        Me.SFTPPassword = New System.Windows.Forms.TextBox()
        Me.SFTPUserName = New System.Windows.Forms.TextBox()
        Me.Host = New System.Windows.Forms.TextBox()
        Me.Port = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CSVFilePath = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtWhen2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.txtWhen1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBoxSince = New System.Windows.Forms.GroupBox()
        Me.CheckAndAllOutstanding = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextSinceX = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.LabelSelectedColumns = New System.Windows.Forms.Label()
        Me.ButtonSelectedColumns = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.LabelComment = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.GroupBoxCondition = New System.Windows.Forms.GroupBox()
        Me.ComboBoxCondition = New System.Windows.Forms.ComboBox()
        Me.TextConditionValue = New System.Windows.Forms.TextBox()
        Me.ComboBoxComparison = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Button68 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.exportFormat_dp = New System.Windows.Forms.TextBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.exportFormat_Date = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.exportFormat_False = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.exportFormat_True = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button7 = New System.Windows.Forms.Button()
        Me.InpSFTPonExport = New System.Windows.Forms.CheckBox()
        Me.TabPage3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBoxSince.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBoxCondition.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.InpSFTPonExport)
        Me.TabPage3.Controls.Add(Me.Button12)
        Me.TabPage3.Controls.Add(Me.CheckBoxSSH)
        Me.TabPage3.Controls.Add(Me.Button6)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.SFTPfolder)
        Me.TabPage3.Controls.Add(Me.SFTPPassword)
        Me.TabPage3.Controls.Add(Me.SFTPUserName)
        Me.TabPage3.Controls.Add(Me.Host)
        Me.TabPage3.Controls.Add(Me.Port)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.Label33)
        Me.TabPage3.Controls.Add(Me.Label34)
        Me.TabPage3.Controls.Add(Me.Label35)
        Me.TabPage3.Controls.Add(Me.Label36)
        Me.TabPage3.Controls.Add(Me.Label38)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(656, 609)
        Me.TabPage3.TabIndex = 3
        Me.TabPage3.Text = "Upload to SFTP Server"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(412, 175)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(106, 23)
        Me.Button12.TabIndex = 64
        Me.Button12.Text = "SFTP Help"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'CheckBoxSSH
        '
        Me.CheckBoxSSH.AutoSize = True
        Me.CheckBoxSSH.Location = New System.Drawing.Point(257, 360)
        Me.CheckBoxSSH.Name = "CheckBoxSSH"
        Me.CheckBoxSSH.Size = New System.Drawing.Size(112, 17)
        Me.CheckBoxSSH.TabIndex = 61
        Me.CheckBoxSSH.Text = "Use SSH Protocol"
        Me.CheckBoxSSH.UseVisualStyleBackColor = True
        Me.CheckBoxSSH.Visible = False
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(412, 139)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(106, 23)
        Me.Button6.TabIndex = 59
        Me.Button6.Text = "Test File Upload"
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
        Me.SFTPfolder.Location = New System.Drawing.Point(146, 258)
        Me.SFTPfolder.Name = "SFTPfolder"
        Me.SFTPfolder.Size = New System.Drawing.Size(372, 20)
        Me.SFTPfolder.TabIndex = 57
        Me.SFTPfolder.Visible = False
        '
        'SFTPPassword
        '
        Me.SFTPPassword.Location = New System.Drawing.Point(146, 215)
        Me.SFTPPassword.Name = "SFTPPassword"
        Me.SFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SFTPPassword.Size = New System.Drawing.Size(372, 20)
        Me.SFTPPassword.TabIndex = 55
        Me.SFTPPassword.Visible = False
        '
        'SFTPUserName
        '
        Me.SFTPUserName.Location = New System.Drawing.Point(146, 113)
        Me.SFTPUserName.Name = "SFTPUserName"
        Me.SFTPUserName.Size = New System.Drawing.Size(372, 20)
        Me.SFTPUserName.TabIndex = 53
        '
        'Host
        '
        Me.Host.Location = New System.Drawing.Point(146, 58)
        Me.Host.Name = "Host"
        Me.Host.Size = New System.Drawing.Size(372, 20)
        Me.Host.TabIndex = 51
        '
        'Port
        '
        Me.Port.Location = New System.Drawing.Point(279, 334)
        Me.Port.Name = "Port"
        Me.Port.Size = New System.Drawing.Size(50, 20)
        Me.Port.TabIndex = 48
        Me.Port.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(143, 242)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(83, 13)
        Me.Label12.TabIndex = 56
        Me.Label12.Text = "Folder (/ or /in/)"
        Me.Label12.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(143, 199)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 13)
        Me.Label13.TabIndex = 54
        Me.Label13.Text = "Password:"
        Me.Label13.Visible = False
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(143, 97)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(39, 13)
        Me.Label33.TabIndex = 52
        Me.Label33.Text = "Parms:"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(143, 42)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(102, 13)
        Me.Label34.TabIndex = 50
        Me.Label34.Text = "Run SFTP Program:"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(335, 337)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(25, 13)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "(22)"
        Me.Label35.Visible = False
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(236, 337)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(29, 13)
        Me.Label36.TabIndex = 47
        Me.Label36.Text = "Port:"
        Me.Label36.Visible = False
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(146, 281)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(372, 46)
        Me.Label38.TabIndex = 44
        Me.Label38.Text = vbTab & vbTab & "Anything with this prefix will be moved, with subject as name (SO MAKE UNIQU" &
    "E)"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Label38.Visible = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBoxSince)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(656, 609)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CSVFilePath)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.Button2)
        Me.GroupBox5.Location = New System.Drawing.Point(9, 523)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(637, 80)
        Me.GroupBox5.TabIndex = 67
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "To Export Directory:"
        '
        'CSVFilePath
        '
        Me.CSVFilePath.Location = New System.Drawing.Point(26, 43)
        Me.CSVFilePath.Name = "CSVFilePath"
        Me.CSVFilePath.Size = New System.Drawing.Size(548, 20)
        Me.CSVFilePath.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(231, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Check the following path for XML files to import:"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(499, 19)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Select"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtWhen2)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Button5)
        Me.GroupBox4.Controls.Add(Me.txtWhen1)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Location = New System.Drawing.Point(332, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(314, 83)
        Me.GroupBox4.TabIndex = 66
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "When:"
        '
        'txtWhen2
        '
        Me.txtWhen2.Location = New System.Drawing.Point(129, 39)
        Me.txtWhen2.Name = "txtWhen2"
        Me.txtWhen2.Size = New System.Drawing.Size(85, 20)
        Me.txtWhen2.TabIndex = 69
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(44, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(76, 13)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "Product Level:"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(233, 10)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 68
        Me.Button5.Text = "Export Now"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'txtWhen1
        '
        Me.txtWhen1.Location = New System.Drawing.Point(129, 13)
        Me.txtWhen1.Name = "txtWhen1"
        Me.txtWhen1.Size = New System.Drawing.Size(85, 20)
        Me.txtWhen1.TabIndex = 44
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(64, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 13)
        Me.Label5.TabIndex = 53
        Me.Label5.Text = "Full Export:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(44, 62)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(245, 15)
        Me.Label1.TabIndex = 55
        Me.Label1.Text = "A comma seperated list of hours.  (E.g. 8,13,18)"
        '
        'GroupBoxSince
        '
        Me.GroupBoxSince.Controls.Add(Me.CheckAndAllOutstanding)
        Me.GroupBoxSince.Controls.Add(Me.Label4)
        Me.GroupBoxSince.Controls.Add(Me.TextSinceX)
        Me.GroupBoxSince.Location = New System.Drawing.Point(9, 466)
        Me.GroupBoxSince.Name = "GroupBoxSince"
        Me.GroupBoxSince.Size = New System.Drawing.Size(637, 51)
        Me.GroupBoxSince.TabIndex = 68
        Me.GroupBoxSince.TabStop = False
        Me.GroupBoxSince.Text = "Export Transaction within the last:"
        '
        'CheckAndAllOutstanding
        '
        Me.CheckAndAllOutstanding.AutoSize = True
        Me.CheckAndAllOutstanding.Location = New System.Drawing.Point(356, 22)
        Me.CheckAndAllOutstanding.Name = "CheckAndAllOutstanding"
        Me.CheckAndAllOutstanding.Size = New System.Drawing.Size(124, 17)
        Me.CheckAndAllOutstanding.TabIndex = 63
        Me.CheckAndAllOutstanding.Text = "and ALL outstanding"
        Me.CheckAndAllOutstanding.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(243, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 22)
        Me.Label4.TabIndex = 56
        Me.Label4.Text = "days"
        '
        'TextSinceX
        '
        Me.TextSinceX.Location = New System.Drawing.Point(148, 19)
        Me.TextSinceX.Name = "TextSinceX"
        Me.TextSinceX.Size = New System.Drawing.Size(89, 20)
        Me.TextSinceX.TabIndex = 62
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox9)
        Me.GroupBox3.Controls.Add(Me.GroupBox8)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.CheckedListBox1)
        Me.GroupBox3.Controls.Add(Me.GroupBoxCondition)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 95)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(637, 365)
        Me.GroupBox3.TabIndex = 65
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tables (double click to select):"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.LabelSelectedColumns)
        Me.GroupBox9.Controls.Add(Me.ButtonSelectedColumns)
        Me.GroupBox9.Location = New System.Drawing.Point(216, 218)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(415, 135)
        Me.GroupBox9.TabIndex = 74
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Selected Columns:"
        '
        'LabelSelectedColumns
        '
        Me.LabelSelectedColumns.Location = New System.Drawing.Point(8, 37)
        Me.LabelSelectedColumns.Name = "LabelSelectedColumns"
        Me.LabelSelectedColumns.Size = New System.Drawing.Size(396, 95)
        Me.LabelSelectedColumns.TabIndex = 70
        Me.LabelSelectedColumns.Text = "Preset List"
        Me.LabelSelectedColumns.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ButtonSelectedColumns
        '
        Me.ButtonSelectedColumns.Location = New System.Drawing.Point(285, 11)
        Me.ButtonSelectedColumns.Name = "ButtonSelectedColumns"
        Me.ButtonSelectedColumns.Size = New System.Drawing.Size(124, 23)
        Me.ButtonSelectedColumns.TabIndex = 69
        Me.ButtonSelectedColumns.Text = "Select Columns"
        Me.ButtonSelectedColumns.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.LabelComment)
        Me.GroupBox8.Location = New System.Drawing.Point(216, 19)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(415, 136)
        Me.GroupBox8.TabIndex = 73
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Table Description:"
        '
        'LabelComment
        '
        Me.LabelComment.Location = New System.Drawing.Point(11, 16)
        Me.LabelComment.Name = "LabelComment"
        Me.LabelComment.Size = New System.Drawing.Size(397, 117)
        Me.LabelComment.TabIndex = 58
        Me.LabelComment.Text = "Can be comma seperated list of companies"
        Me.LabelComment.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(208, 199)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(0, 13)
        Me.Label16.TabIndex = 72
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(204, 334)
        Me.CheckedListBox1.TabIndex = 58
        '
        'GroupBoxCondition
        '
        Me.GroupBoxCondition.Controls.Add(Me.ComboBoxCondition)
        Me.GroupBoxCondition.Controls.Add(Me.TextConditionValue)
        Me.GroupBoxCondition.Controls.Add(Me.ComboBoxComparison)
        Me.GroupBoxCondition.Location = New System.Drawing.Point(216, 161)
        Me.GroupBoxCondition.Name = "GroupBoxCondition"
        Me.GroupBoxCondition.Size = New System.Drawing.Size(415, 51)
        Me.GroupBoxCondition.TabIndex = 63
        Me.GroupBoxCondition.TabStop = False
        Me.GroupBoxCondition.Text = "Condition:"
        '
        'ComboBoxCondition
        '
        Me.ComboBoxCondition.FormattingEnabled = True
        Me.ComboBoxCondition.Location = New System.Drawing.Point(11, 19)
        Me.ComboBoxCondition.Name = "ComboBoxCondition"
        Me.ComboBoxCondition.Size = New System.Drawing.Size(135, 21)
        Me.ComboBoxCondition.TabIndex = 59
        '
        'TextConditionValue
        '
        Me.TextConditionValue.Location = New System.Drawing.Point(244, 20)
        Me.TextConditionValue.Name = "TextConditionValue"
        Me.TextConditionValue.Size = New System.Drawing.Size(164, 20)
        Me.TextConditionValue.TabIndex = 62
        '
        'ComboBoxComparison
        '
        Me.ComboBoxComparison.FormattingEnabled = True
        Me.ComboBoxComparison.Items.AddRange(New Object() {"equals", "begins with", "not equal"})
        Me.ComboBoxComparison.Location = New System.Drawing.Point(149, 19)
        Me.ComboBoxComparison.Name = "ComboBoxComparison"
        Me.ComboBoxComparison.Size = New System.Drawing.Size(89, 21)
        Me.ComboBoxComparison.TabIndex = 61
        Me.ComboBoxComparison.Text = "equal"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.txtCompany)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(313, 83)
        Me.GroupBox2.TabIndex = 64
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Company/Companies:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(19, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(117, 13)
        Me.Label6.TabIndex = 58
        Me.Label6.Text = "Company Code/Codes:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(22, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(285, 20)
        Me.Label2.TabIndex = 57
        Me.Label2.Text = "Can be comma seperated list of companies"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(232, 10)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 56
        Me.Button1.Text = "Select"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(22, 36)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(285, 20)
        Me.txtCompany.TabIndex = 55
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(7, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(664, 635)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Controls.Add(Me.GroupBox6)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(656, 609)
        Me.TabPage2.TabIndex = 4
        Me.TabPage2.Text = "Other"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Button68)
        Me.GroupBox7.Controls.Add(Me.Label10)
        Me.GroupBox7.Controls.Add(Me.exportFormat_dp)
        Me.GroupBox7.Location = New System.Drawing.Point(12, 127)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(415, 51)
        Me.GroupBox7.TabIndex = 71
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Doubles and Currency DP"
        '
        'Button68
        '
        Me.Button68.Image = CType(resources.GetObject("Button68.Image"), System.Drawing.Image)
        Me.Button68.Location = New System.Drawing.Point(187, 15)
        Me.Button68.Name = "Button68"
        Me.Button68.Size = New System.Drawing.Size(26, 26)
        Me.Button68.TabIndex = 64
        Me.Button68.Text = "..."
        Me.Button68.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(35, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(83, 13)
        Me.Label10.TabIndex = 63
        Me.Label10.Text = "Decimal Places:"
        '
        'exportFormat_dp
        '
        Me.exportFormat_dp.Location = New System.Drawing.Point(124, 19)
        Me.exportFormat_dp.Name = "exportFormat_dp"
        Me.exportFormat_dp.Size = New System.Drawing.Size(41, 20)
        Me.exportFormat_dp.TabIndex = 62
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.Label11)
        Me.GroupBox6.Controls.Add(Me.exportFormat_Date)
        Me.GroupBox6.Location = New System.Drawing.Point(12, 70)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(415, 51)
        Me.GroupBox6.TabIndex = 70
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Date Format"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(276, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(63, 13)
        Me.Label14.TabIndex = 64
        Me.Label14.Text = "yyyy-MM-dd"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(50, 22)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 13)
        Me.Label11.TabIndex = 63
        Me.Label11.Text = "Date Format:"
        '
        'exportFormat_Date
        '
        Me.exportFormat_Date.Location = New System.Drawing.Point(124, 19)
        Me.exportFormat_Date.Name = "exportFormat_Date"
        Me.exportFormat_Date.Size = New System.Drawing.Size(137, 20)
        Me.exportFormat_Date.TabIndex = 62
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.exportFormat_False)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.exportFormat_True)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(415, 51)
        Me.GroupBox1.TabIndex = 69
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Export Boolean Values"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(226, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 65
        Me.Label8.Text = "False:"
        '
        'exportFormat_False
        '
        Me.exportFormat_False.Location = New System.Drawing.Point(264, 19)
        Me.exportFormat_False.Name = "exportFormat_False"
        Me.exportFormat_False.Size = New System.Drawing.Size(89, 20)
        Me.exportFormat_False.TabIndex = 64
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(86, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 13)
        Me.Label9.TabIndex = 63
        Me.Label9.Text = "True:"
        '
        'exportFormat_True
        '
        Me.exportFormat_True.Location = New System.Drawing.Point(124, 19)
        Me.exportFormat_True.Name = "exportFormat_True"
        Me.exportFormat_True.Size = New System.Drawing.Size(89, 20)
        Me.exportFormat_True.TabIndex = 62
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(185, 647)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(117, 35)
        Me.Button4.TabIndex = 5
        Me.Button4.Text = "&Cancel"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(347, 647)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(117, 35)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "&OK"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 250
        '
        'Button7
        '
        Me.Button7.Image = CType(resources.GetObject("Button7.Image"), System.Drawing.Image)
        Me.Button7.Location = New System.Drawing.Point(640, 5)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(26, 26)
        Me.Button7.TabIndex = 69
        Me.Button7.Text = "..."
        Me.Button7.UseVisualStyleBackColor = True
        '
        'InpSFTPonExport
        '
        Me.InpSFTPonExport.AutoSize = True
        Me.InpSFTPonExport.Location = New System.Drawing.Point(279, 158)
        Me.InpSFTPonExport.Name = "InpSFTPonExport"
        Me.InpSFTPonExport.Size = New System.Drawing.Size(123, 17)
        Me.InpSFTPonExport.TabIndex = 65
        Me.InpSFTPonExport.Text = "Enabled After Export"
        Me.InpSFTPonExport.UseVisualStyleBackColor = True
        '
        'frmSettingsExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(683, 692)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "frmSettingsExport"
        Me.Text = "frmSettingsExport"
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBoxSince.ResumeLayout(False)
        Me.GroupBoxSince.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBoxCondition.ResumeLayout(False)
        Me.GroupBoxCondition.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Button6 As Button
    Friend WithEvents Label21 As Label
    Friend WithEvents SFTPfolder As TextBox
    Friend WithEvents SFTPPassword As TextBox
    Friend WithEvents SFTPUserName As TextBox
    Friend WithEvents Host As TextBox
    Friend WithEvents Port As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents Label34 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents Label38 As Label
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents CSVFilePath As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Button5 As Button
    Friend WithEvents txtWhen1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents ButtonSelectedColumns As Button
    Friend WithEvents GroupBoxSince As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TextSinceX As TextBox
    Friend WithEvents CheckedListBox1 As CheckedListBox
    Friend WithEvents LabelComment As Label
    Friend WithEvents GroupBoxCondition As GroupBox
    Friend WithEvents ComboBoxCondition As ComboBox
    Friend WithEvents TextConditionValue As TextBox
    Friend WithEvents ComboBoxComparison As ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents txtCompany As TextBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents Button4 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents LabelSelectedColumns As Label
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents Label10 As Label
    Friend WithEvents exportFormat_dp As TextBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents Label11 As Label
    Friend WithEvents exportFormat_Date As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label8 As Label
    Friend WithEvents exportFormat_False As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents exportFormat_True As TextBox
    Friend WithEvents Button68 As Button
    Friend WithEvents Label14 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Button7 As Button
    Friend WithEvents CheckAndAllOutstanding As CheckBox
    Friend WithEvents txtWhen2 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CheckBoxSSH As CheckBox
    Friend WithEvents Button12 As Button
    Friend WithEvents InpSFTPonExport As CheckBox
End Class
