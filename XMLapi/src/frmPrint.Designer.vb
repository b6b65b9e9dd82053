<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.ComboPrinters = New System.Windows.Forms.ComboBox()
        Me.CheckPrint = New System.Windows.Forms.CheckBox()
        Me.CheckedList = New System.Windows.Forms.CheckedListBox()
        Me.CheckEmail = New System.Windows.Forms.CheckBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.txtSmallHelp = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.InpNoCopies = New System.Windows.Forms.TextBox()
        Me.TextManualEmail = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(145, 248)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(118, 30)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Preview"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(21, 248)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(118, 30)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(269, 248)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(118, 30)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "Print/Send"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'ComboPrinters
        '
        Me.ComboPrinters.FormattingEnabled = True
        Me.ComboPrinters.Location = New System.Drawing.Point(86, 18)
        Me.ComboPrinters.Name = "ComboPrinters"
        Me.ComboPrinters.Size = New System.Drawing.Size(269, 21)
        Me.ComboPrinters.TabIndex = 1
        '
        'CheckPrint
        '
        Me.CheckPrint.AutoSize = True
        Me.CheckPrint.Location = New System.Drawing.Point(21, 21)
        Me.CheckPrint.Name = "CheckPrint"
        Me.CheckPrint.Size = New System.Drawing.Size(59, 17)
        Me.CheckPrint.TabIndex = 0
        Me.CheckPrint.Text = "Print to"
        Me.CheckPrint.UseVisualStyleBackColor = True
        '
        'CheckedList
        '
        Me.CheckedList.CheckOnClick = True
        Me.CheckedList.FormattingEnabled = True
        Me.CheckedList.Location = New System.Drawing.Point(87, 77)
        Me.CheckedList.Name = "CheckedList"
        Me.CheckedList.ScrollAlwaysVisible = True
        Me.CheckedList.Size = New System.Drawing.Size(269, 124)
        Me.CheckedList.TabIndex = 4
        '
        'CheckEmail
        '
        Me.CheckEmail.AutoSize = True
        Me.CheckEmail.Location = New System.Drawing.Point(21, 77)
        Me.CheckEmail.Name = "CheckEmail"
        Me.CheckEmail.Size = New System.Drawing.Size(63, 17)
        Me.CheckEmail.TabIndex = 3
        Me.CheckEmail.Text = "Email to"
        Me.CheckEmail.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Image = CType(resources.GetObject("Button12.Image"), System.Drawing.Image)
        Me.Button12.Location = New System.Drawing.Point(381, 12)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(26, 26)
        Me.Button12.TabIndex = 46
        Me.Button12.Text = "..."
        Me.Button12.UseVisualStyleBackColor = True
        '
        'txtSmallHelp
        '
        Me.txtSmallHelp.Location = New System.Drawing.Point(84, 225)
        Me.txtSmallHelp.Name = "txtSmallHelp"
        Me.txtSmallHelp.Size = New System.Drawing.Size(271, 20)
        Me.txtSmallHelp.TabIndex = 47
        Me.txtSmallHelp.Text = "5 User Pro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V6.7.0 working with Sage Line 50 V21" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtSmallHelp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(147, 48)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(70, 18)
        Me.Label37.TabIndex = 48
        Me.Label37.Text = "No copies:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'InpNoCopies
        '
        Me.InpNoCopies.Location = New System.Drawing.Point(223, 45)
        Me.InpNoCopies.Name = "InpNoCopies"
        Me.InpNoCopies.Size = New System.Drawing.Size(40, 20)
        Me.InpNoCopies.TabIndex = 2
        '
        'TextManualEmail
        '
        Me.TextManualEmail.Location = New System.Drawing.Point(87, 202)
        Me.TextManualEmail.Name = "TextManualEmail"
        Me.TextManualEmail.Size = New System.Drawing.Size(268, 20)
        Me.TextManualEmail.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(55, 205)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "And:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 286)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(391, 20)
        Me.Label2.TabIndex = 52
        Me.Label2.Text = "This Print Option can be turned off in [Setup] under ‘Printing’ Tab"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 306)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(391, 37)
        Me.Label3.TabIndex = 53
        Me.Label3.Text = "Tip: Outlook >> Trust Centre >> Program Access - Set 'Never warn me about...' to " &
    "stop outlook asking for permission  to send e-mails"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 342)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(391, 20)
        Me.Label4.TabIndex = 54
        Me.Label4.Text = "Sage 50 V24 onwards required"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmPrint
        '
        Me.AcceptButton = Me.Button3
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(415, 363)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextManualEmail)
        Me.Controls.Add(Me.InpNoCopies)
        Me.Controls.Add(Me.Label37)
        Me.Controls.Add(Me.txtSmallHelp)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.CheckEmail)
        Me.Controls.Add(Me.CheckedList)
        Me.Controls.Add(Me.CheckPrint)
        Me.Controls.Add(Me.ComboPrinters)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Name = "frmPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmPrint"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents ComboPrinters As ComboBox
    Friend WithEvents CheckPrint As CheckBox
    Friend WithEvents CheckedList As CheckedListBox
    Friend WithEvents CheckEmail As CheckBox
    Friend WithEvents Button12 As Button
    Friend WithEvents txtSmallHelp As Label
    Friend WithEvents Label37 As Label
    Friend WithEvents InpNoCopies As TextBox
    Friend WithEvents TextManualEmail As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
End Class
