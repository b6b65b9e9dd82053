Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents InpVersion As System.Windows.Forms.MaskedTextBox
    Friend WithEvents InpVersion2 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents INpReg As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents autoImportCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimerReact As System.Windows.Forms.Timer
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem30 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents ButtonStopExport As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Button1 = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.INpReg = New System.Windows.Forms.MaskedTextBox
        Me.ButtonStopExport = New System.Windows.Forms.Button
        Me.InpVersion = New System.Windows.Forms.MaskedTextBox
        Me.InpVersion2 = New System.Windows.Forms.MaskedTextBox
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Button3 = New System.Windows.Forms.Button
        Me.autoImportCheckBox = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TimerReact = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(127, 256)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(162, 32)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Import"
        Me.Button1.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(0, 8)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(400, 238)
        Me.ListBox1.TabIndex = 1
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem3, Me.MenuItem16, Me.MenuItem13})
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 0
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.MenuItem11, Me.MenuItem28, Me.MenuItem24, Me.MenuItem10, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem8, Me.MenuItem9, Me.MenuItem22, Me.MenuItem27, Me.MenuItem25, Me.MenuItem30})
        Me.MenuItem3.Text = "&View"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.Text = "Import System Settings"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 1
        Me.MenuItem11.Text = "Import Mapping Settings"
        '
        'MenuItem28
        '
        Me.MenuItem28.Index = 2
        Me.MenuItem28.Text = "-"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 3
        Me.MenuItem24.Text = "Browser Import Directory"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 4
        Me.MenuItem10.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Text = "Activity Log"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 6
        Me.MenuItem5.Text = "Error Log"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 7
        Me.MenuItem6.Text = "Warning Log"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 8
        Me.MenuItem8.Text = "-"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 9
        Me.MenuItem9.Text = "Clear Logs"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 10
        Me.MenuItem22.Text = "Field Database in MS Access"
        Me.MenuItem22.Visible = False
        '
        'MenuItem27
        '
        Me.MenuItem27.Index = 11
        Me.MenuItem27.Text = "-"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 12
        Me.MenuItem25.Text = "Export Directory"
        Me.MenuItem25.Visible = False
        '
        'MenuItem30
        '
        Me.MenuItem30.Index = 13
        Me.MenuItem30.Text = "Change Accounts Application"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 1
        Me.MenuItem16.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem12, Me.MenuItem23, Me.MenuItem2, Me.MenuItem1, Me.MenuItem20, Me.MenuItem15, Me.MenuItem18, Me.MenuItem19, Me.MenuItem17})
        Me.MenuItem16.Text = "Export"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 0
        Me.MenuItem12.Text = "Export Settings"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 1
        Me.MenuItem23.Text = "Export to CSV Common"
        Me.MenuItem23.Visible = False
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "Export XML Tag List"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 4
        Me.MenuItem20.Text = "-"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 5
        Me.MenuItem15.Text = "Run Main Export Now"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 6
        Me.MenuItem18.Text = "Run Product Level Export Now"
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 7
        Me.MenuItem19.Text = "-"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 8
        Me.MenuItem17.Text = "Browser Export Directory"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 2
        Me.MenuItem13.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem14, Me.MenuItem21})
        Me.MenuItem13.Text = "Help"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 0
        Me.MenuItem14.Text = "Online Manual"
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 1
        Me.MenuItem21.Text = "Registration / Buy License"
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Location = New System.Drawing.Point(8, 296)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(392, 72)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Click on Line to view"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(344, 248)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(56, 24)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Clear"
        '
        'Timer1
        '
        Me.Timer1.Interval = 30000
        '
        'INpReg
        '
        Me.INpReg.BackColor = System.Drawing.SystemColors.MenuBar
        Me.INpReg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.INpReg.Location = New System.Drawing.Point(8, 370)
        Me.INpReg.Name = "INpReg"
        Me.INpReg.Size = New System.Drawing.Size(392, 13)
        Me.INpReg.TabIndex = 63
        Me.INpReg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ButtonStopExport
        '
        Me.ButtonStopExport.Location = New System.Drawing.Point(145, 261)
        Me.ButtonStopExport.Name = "ButtonStopExport"
        Me.ButtonStopExport.Size = New System.Drawing.Size(162, 32)
        Me.ButtonStopExport.TabIndex = 64
        Me.ButtonStopExport.Text = "Stop Export"
        Me.ButtonStopExport.UseVisualStyleBackColor = True
        Me.ButtonStopExport.Visible = False
        '
        'InpVersion
        '
        Me.InpVersion.BackColor = System.Drawing.SystemColors.MenuBar
        Me.InpVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InpVersion.Location = New System.Drawing.Point(8, 385)
        Me.InpVersion.Name = "InpVersion"
        Me.InpVersion.Size = New System.Drawing.Size(392, 13)
        Me.InpVersion.TabIndex = 66
        Me.InpVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'InpVersion2
        '
        Me.InpVersion2.BackColor = System.Drawing.SystemColors.MenuBar
        Me.InpVersion2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InpVersion2.Location = New System.Drawing.Point(8, 401)
        Me.InpVersion2.Name = "InpVersion2"
        Me.InpVersion2.Size = New System.Drawing.Size(392, 13)
        Me.InpVersion2.TabIndex = 67
        Me.InpVersion2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(344, 274)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(56, 24)
        Me.Button3.TabIndex = 65
        Me.Button3.Text = "Copy"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'autoImportCheckBox
        '
        Me.autoImportCheckBox.AutoSize = True
        Me.autoImportCheckBox.Location = New System.Drawing.Point(6, 256)
        Me.autoImportCheckBox.Name = "autoImportCheckBox"
        Me.autoImportCheckBox.Size = New System.Drawing.Size(80, 17)
        Me.autoImportCheckBox.TabIndex = 68
        Me.autoImportCheckBox.Text = "Auto Import"
        Me.autoImportCheckBox.UseVisualStyleBackColor = True
        Me.autoImportCheckBox.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(26, 273)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 69
        Me.Label1.Text = "Label1"
        Me.Label1.Visible = False
        '
        'TimerReact
        '
        Me.TimerReact.Enabled = True
        Me.TimerReact.Interval = 2000
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 425)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.autoImportCheckBox)
        Me.Controls.Add(Me.InpVersion2)
        Me.Controls.Add(Me.InpVersion)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.ButtonStopExport)
        Me.Controls.Add(Me.INpReg)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "XML eGateway Importer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
