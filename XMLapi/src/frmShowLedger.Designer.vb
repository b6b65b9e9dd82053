<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowLedger
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.headersListView = New System.Windows.Forms.ListView()
        Me.headerTransactionNumberColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerTypeColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerTransactionDateColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerReferenceColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerDetailsColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.HeaderAmountColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerOutstandingColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headerDue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.headersLabel = New System.Windows.Forms.Label()
        Me.splitsListView = New System.Windows.Forms.ListView()
        Me.splitNumberColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitColumnHeaderType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitColumnHeaderDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitColumnHeaderRef = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitNominalCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitDetailsColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitColumnHeaderDebit = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitColumnHeaderCredit = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.splitsLabel = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtSummary = New System.Windows.Forms.Label()
        Me.CheckOS = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'headersListView
        '
        Me.headersListView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.headersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.headerTransactionNumberColumnHeader, Me.headerTypeColumnHeader, Me.headerTransactionDateColumnHeader, Me.headerReferenceColumnHeader, Me.headerDetailsColumnHeader, Me.HeaderAmountColumnHeader, Me.headerOutstandingColumnHeader, Me.headerDue, Me.ColumnHeader1})
        Me.headersListView.FullRowSelect = True
        Me.headersListView.HideSelection = False
        Me.headersListView.Location = New System.Drawing.Point(3, 21)
        Me.headersListView.MultiSelect = False
        Me.headersListView.Name = "headersListView"
        Me.headersListView.Size = New System.Drawing.Size(742, 178)
        Me.headersListView.TabIndex = 4
        Me.headersListView.UseCompatibleStateImageBehavior = False
        Me.headersListView.View = System.Windows.Forms.View.Details
        '
        'headerTransactionNumberColumnHeader
        '
        Me.headerTransactionNumberColumnHeader.Text = "No."
        Me.headerTransactionNumberColumnHeader.Width = 45
        '
        'headerTypeColumnHeader
        '
        Me.headerTypeColumnHeader.Text = "Type"
        Me.headerTypeColumnHeader.Width = 40
        '
        'headerTransactionDateColumnHeader
        '
        Me.headerTransactionDateColumnHeader.Text = "Date"
        Me.headerTransactionDateColumnHeader.Width = 78
        '
        'headerReferenceColumnHeader
        '
        Me.headerReferenceColumnHeader.Text = "Ref."
        Me.headerReferenceColumnHeader.Width = 73
        '
        'headerDetailsColumnHeader
        '
        Me.headerDetailsColumnHeader.Text = "Details"
        Me.headerDetailsColumnHeader.Width = 200
        '
        'HeaderAmountColumnHeader
        '
        Me.HeaderAmountColumnHeader.Text = "Amount"
        Me.HeaderAmountColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.HeaderAmountColumnHeader.Width = 75
        '
        'headerOutstandingColumnHeader
        '
        Me.headerOutstandingColumnHeader.Text = "Outstanding"
        Me.headerOutstandingColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.headerOutstandingColumnHeader.Width = 75
        '
        'headerDue
        '
        Me.headerDue.Text = "Days"
        Me.headerDue.Width = 110
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "No"
        Me.ColumnHeader1.Width = 0
        '
        'headersLabel
        '
        Me.headersLabel.AutoSize = True
        Me.headersLabel.Location = New System.Drawing.Point(6, 5)
        Me.headersLabel.Name = "headersLabel"
        Me.headersLabel.Size = New System.Drawing.Size(47, 13)
        Me.headersLabel.TabIndex = 5
        Me.headersLabel.Text = "Headers"
        '
        'splitsListView
        '
        Me.splitsListView.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.splitsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.splitNumberColumnHeader, Me.splitColumnHeaderType, Me.splitColumnHeaderDate, Me.splitColumnHeaderRef, Me.splitNominalCode, Me.splitDetailsColumnHeader, Me.splitColumnHeaderDebit, Me.splitColumnHeaderCredit})
        Me.splitsListView.FullRowSelect = True
        Me.splitsListView.Location = New System.Drawing.Point(3, 218)
        Me.splitsListView.MultiSelect = False
        Me.splitsListView.Name = "splitsListView"
        Me.splitsListView.Size = New System.Drawing.Size(742, 183)
        Me.splitsListView.TabIndex = 6
        Me.splitsListView.UseCompatibleStateImageBehavior = False
        Me.splitsListView.View = System.Windows.Forms.View.Details
        '
        'splitNumberColumnHeader
        '
        Me.splitNumberColumnHeader.Text = "No."
        Me.splitNumberColumnHeader.Width = 52
        '
        'splitColumnHeaderType
        '
        Me.splitColumnHeaderType.Text = "Type"
        Me.splitColumnHeaderType.Width = 40
        '
        'splitColumnHeaderDate
        '
        Me.splitColumnHeaderDate.Text = "Date"
        Me.splitColumnHeaderDate.Width = 80
        '
        'splitColumnHeaderRef
        '
        Me.splitColumnHeaderRef.Text = "Ref"
        '
        'splitNominalCode
        '
        Me.splitNominalCode.Text = "N/C Code"
        Me.splitNominalCode.Width = 64
        '
        'splitDetailsColumnHeader
        '
        Me.splitDetailsColumnHeader.Text = "Details"
        Me.splitDetailsColumnHeader.Width = 270
        '
        'splitColumnHeaderDebit
        '
        Me.splitColumnHeaderDebit.Text = "Amount"
        Me.splitColumnHeaderDebit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.splitColumnHeaderDebit.Width = 72
        '
        'splitColumnHeaderCredit
        '
        Me.splitColumnHeaderCredit.Text = "Payment"
        Me.splitColumnHeaderCredit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.splitColumnHeaderCredit.Width = 72
        '
        'splitsLabel
        '
        Me.splitsLabel.AutoSize = True
        Me.splitsLabel.Location = New System.Drawing.Point(0, 202)
        Me.splitsLabel.Name = "splitsLabel"
        Me.splitsLabel.Size = New System.Drawing.Size(32, 13)
        Me.splitsLabel.TabIndex = 8
        Me.splitsLabel.Text = "Lines"
        '
        'Timer1
        '
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(833, 242)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(38, 33)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtSummary
        '
        Me.txtSummary.Location = New System.Drawing.Point(12, 407)
        Me.txtSummary.Name = "txtSummary"
        Me.txtSummary.Size = New System.Drawing.Size(733, 24)
        Me.txtSummary.TabIndex = 10
        Me.txtSummary.Text = "5 User Pro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V6.7.0 working with Sage" & _
    " Line 50 V21" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtSummary.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'CheckOS
        '
        Me.CheckOS.AutoSize = True
        Me.CheckOS.Location = New System.Drawing.Point(642, 3)
        Me.CheckOS.Name = "CheckOS"
        Me.CheckOS.Size = New System.Drawing.Size(76, 17)
        Me.CheckOS.TabIndex = 11
        Me.CheckOS.Text = "Show O/S"
        Me.CheckOS.UseVisualStyleBackColor = True
        '
        'frmShowLedger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(749, 427)
        Me.Controls.Add(Me.CheckOS)
        Me.Controls.Add(Me.txtSummary)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.headersListView)
        Me.Controls.Add(Me.splitsLabel)
        Me.Controls.Add(Me.splitsListView)
        Me.Controls.Add(Me.headersLabel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShowLedger"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NavigateTransactionsForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents headersListView As System.Windows.Forms.ListView
    Friend WithEvents headersLabel As System.Windows.Forms.Label
    Friend WithEvents splitsListView As System.Windows.Forms.ListView
    Friend WithEvents splitsLabel As System.Windows.Forms.Label
    Friend WithEvents headerTransactionNumberColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents headerTypeColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents headerTransactionDateColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents headerReferenceColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents headerDetailsColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents HeaderAmountColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents headerOutstandingColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitNumberColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitNominalCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitDetailsColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitColumnHeaderDebit As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents splitColumnHeaderCredit As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitColumnHeaderType As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitColumnHeaderDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents splitColumnHeaderRef As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As Button
    Friend WithEvents headerDue As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtSummary As Label
    Friend WithEvents CheckOS As CheckBox
    Friend WithEvents ColumnHeader1 As ColumnHeader
End Class
