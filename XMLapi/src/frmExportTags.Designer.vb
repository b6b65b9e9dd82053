<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportTags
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
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkTrans = New System.Windows.Forms.CheckBox()
        Me.chkNom = New System.Windows.Forms.CheckBox()
        Me.chkAdj = New System.Windows.Forms.CheckBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.chkSupp = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(12, 9)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(108, 13)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "Export XML Tags:"
        '
        'chkCust
        '
        Me.chkCust.AutoSize = True
        Me.chkCust.Location = New System.Drawing.Point(149, 39)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(70, 17)
        Me.chkCust.TabIndex = 22
        Me.chkCust.Text = "Customer"
        Me.chkCust.UseVisualStyleBackColor = True
        '
        'chkTrans
        '
        Me.chkTrans.AutoSize = True
        Me.chkTrans.Location = New System.Drawing.Point(149, 85)
        Me.chkTrans.Name = "chkTrans"
        Me.chkTrans.Size = New System.Drawing.Size(114, 17)
        Me.chkTrans.TabIndex = 24
        Me.chkTrans.Text = "Transaction Import"
        Me.chkTrans.UseVisualStyleBackColor = True
        '
        'chkNom
        '
        Me.chkNom.AutoSize = True
        Me.chkNom.Location = New System.Drawing.Point(149, 108)
        Me.chkNom.Name = "chkNom"
        Me.chkNom.Size = New System.Drawing.Size(96, 17)
        Me.chkNom.TabIndex = 25
        Me.chkNom.Text = "Nominal Import"
        Me.chkNom.UseVisualStyleBackColor = True
        '
        'chkAdj
        '
        Me.chkAdj.AutoSize = True
        Me.chkAdj.Location = New System.Drawing.Point(149, 131)
        Me.chkAdj.Name = "chkAdj"
        Me.chkAdj.Size = New System.Drawing.Size(109, 17)
        Me.chkAdj.TabIndex = 26
        Me.chkAdj.Text = "Stock Adjustment"
        Me.chkAdj.UseVisualStyleBackColor = True
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(10, 167)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(372, 46)
        Me.Label39.TabIndex = 28
        Me.Label39.Text = "Select the above entities to export all XML tags to file, then use this as a tem" & _
    "plate to create files to import.  Simply delete those fields you need to use."
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(52, 216)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(117, 35)
        Me.Button4.TabIndex = 30
        Me.Button4.Text = "&Cancel"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(214, 216)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(117, 35)
        Me.Button3.TabIndex = 29
        Me.Button3.Text = "&OK"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'chkSupp
        '
        Me.chkSupp.AutoSize = True
        Me.chkSupp.Location = New System.Drawing.Point(149, 62)
        Me.chkSupp.Name = "chkSupp"
        Me.chkSupp.Size = New System.Drawing.Size(64, 17)
        Me.chkSupp.TabIndex = 31
        Me.chkSupp.Text = "Supplier"
        Me.chkSupp.UseVisualStyleBackColor = True
        '
        'frmExportTags
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 263)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkSupp)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.chkAdj)
        Me.Controls.Add(Me.chkNom)
        Me.Controls.Add(Me.chkTrans)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.chkCust)
        Me.Name = "frmExportTags"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label17 As Label
    Friend WithEvents chkCust As CheckBox
    Friend WithEvents chkTrans As CheckBox
    Friend WithEvents chkNom As CheckBox
    Friend WithEvents chkAdj As CheckBox
    Friend WithEvents Label39 As Label
    Friend WithEvents Button4 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents chkSupp As CheckBox
End Class
