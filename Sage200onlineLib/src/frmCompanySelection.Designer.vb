<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompanySelection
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
        Me.CompanyListView = New System.Windows.Forms.ListView()
        Me.CompCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CompName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Path = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CompanyListView
        '
        Me.CompanyListView.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CompanyListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CompCode, Me.CompName, Me.Path})
        Me.CompanyListView.FullRowSelect = True
        Me.CompanyListView.HideSelection = False
        Me.CompanyListView.Location = New System.Drawing.Point(4, 10)
        Me.CompanyListView.MultiSelect = False
        Me.CompanyListView.Name = "CompanyListView"
        Me.CompanyListView.Size = New System.Drawing.Size(542, 220)
        Me.CompanyListView.TabIndex = 5
        Me.CompanyListView.UseCompatibleStateImageBehavior = False
        Me.CompanyListView.View = System.Windows.Forms.View.Details
        '
        'CompCode
        '
        Me.CompCode.Text = "CompCode"
        Me.CompCode.Width = 81
        '
        'CompName
        '
        Me.CompName.Text = "Company Name"
        Me.CompName.Width = 193
        '
        'Path
        '
        Me.Path.Text = "PATH"
        Me.Path.Width = 278
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(280, 236)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(107, 27)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(167, 236)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(107, 27)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmCompanySelection
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(558, 270)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.CompanyListView)
        Me.Name = "frmCompanySelection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Company"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CompanyListView As System.Windows.Forms.ListView
    Friend WithEvents CompCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents CompName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Path As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
