''' <summary>
''' Shows the transaction ledger of one sales or purchase account. QueryData creates the account
''' record through the workspace given to the constructor and puts the name, balance and available
''' credit in the title bar. For a customer it also puts an aged-debt summary in the text box.
''' GetHeaders then follows the account's linked headers into the upper list, storing each header's
''' record number in the last column. Selecting a header re-reads it by that number and fills the
''' lower list with its splits and their usage records. AccCode and IsCustomer must be set before
''' QueryData runs.
''' </summary>
Public Class frmShowLedger
    Public AccCode As String = ""
    Public IsCustomer As Boolean

    ''' <summary>
    ''' Filled by QueryData. Available credit is the credit limit less the balance, so a 1,000.00
    ''' limit with 250.00 owed gives 750.00.
    ''' </summary>
    Private AccAvailableCredit As Double = 0
    Private AccCreditLimit As Double = 0
    Private AccBalance As Double = 0

    ''' <summary>
    ''' Late-bound workspace whose CreateObject builds the account record that the chain of links
    ''' starts from.
    ''' </summary>
    Private ws
    ''' <summary>
    ''' Records chained through Link: account record to header, header to split, split to usage.
    ''' oHeaderData is shared by GetHeaders and the selection handler.
    ''' </summary>
    Private oSalesRecord
    Private oPurRecord
    Private oHeaderData
    Private oSplitData
    Private oUsageData

    Public Sub New(ByRef w)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ws = w
    End Sub

    Private Sub customerReferenceComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the header list from the account record QueryData created, so it must run after
    ''' QueryData has set oSalesRecord or oPurRecord.
    ''' </summary>
    Private Sub GetHeaders(ByVal FilterOutstanding As Boolean)

        headersListView.Items.Clear()
        If IsCustomer Then
            oHeaderData = oSalesRecord.Link
        Else
            oHeaderData = oPurRecord.Link
        End If
        ' An account with no transactions has no first record, so nothing is listed.
        If Not oHeaderData.MoveFirst() Then Exit Sub
        Do
            Dim headersListViewItem As New ListViewItem
            ' The row's text is the TRAN_NUMBER of the header's first split.
            oSplitData = oHeaderData.Link
            oSplitData.MoveFirst()
            headersListViewItem.Text = oSplitData.Fields.Item("TRAN_NUMBER").Value

            Dim DoNow As Boolean = False
            ' Outstanding amount is gross less paid. For example, net 100.00 plus tax 20.00 less
            ' 50.00 paid gives 70.00.
            Dim Bal As Double = CDbl(oHeaderData.Fields.Item("Net_Amount").Value) + CDbl(oHeaderData.Fields.Item("Tax_Amount").Value) - CDbl(oHeaderData.Fields.Item("Amount_Paid").Value)

            If FilterOutstanding Then
                ' The amount is rounded to two places first, so a residue such as 0.001 counts as
                ' settled and the header is hidden when filtering.
                If Not (acc.functions.roundDp(Bal, 2) = 0) Then
                    DoNow = True
                End If
            Else
                DoNow = True
            End If

            If DoNow Then

                headersListViewItem.SubItems.Add(acc.trans.GetTransTypeName(oHeaderData.Fields.Item("Type").Value))
                headersListViewItem.SubItems.Add(CDate(oHeaderData.Fields.Item("Date").Value).Date)
                headersListViewItem.SubItems.Add(oHeaderData.Fields.Item("Inv_ref").Value)
                headersListViewItem.SubItems.Add(oHeaderData.Fields.Item("Details").Value)
                headersListViewItem.SubItems.Add(String.Format("{0:###,###,##0.00}", (CDbl(oHeaderData.Fields.Item("Net_Amount").Value) + _
                                                                                     CDbl(oHeaderData.Fields.Item("Tax_Amount").Value))))

                ' Settled headers get two blank cells so that every row has the same columns and
                ' the record number stays at index 8.
                If Format(Bal, "#0.00") <> "0.00" Then
                    headersListViewItem.SubItems.Add(String.Format("{0:###,###,##0.00}", Bal))
                    ' Due date followed by the days until due. DateDiff counts from the due date
                    ' to now and is negated, so a date due in 5 days shows "- 5" and one 10 days
                    ' overdue shows "- -10".
                    headersListViewItem.SubItems.Add(CDate(oHeaderData.Fields.Item("DATE_DUE").Value).ToShortDateString & " - " & -DateDiff(DateInterval.Day, CDate(oHeaderData.Fields.Item("DATE_DUE").Value), Now))
                Else
                    headersListViewItem.SubItems.Add("")
                    headersListViewItem.SubItems.Add("")
                End If

                ' Index 8 is read back by getSelectedHeaderNo to find this header again.
                headersListViewItem.SubItems.Add(oHeaderData.RecordNumber)
                headersListView.Items.Add(headersListViewItem)
                headersListViewItem = Nothing

            End If

        Loop Until Not oHeaderData.MoveNext

    End Sub

    ''' <summary>
    ''' Returns the record number of the selected row, or 0 when nothing is selected. If several
    ''' rows are selected, the last one wins. ref receives that row's column 4, the details text.
    ''' </summary>
    Public Function getSelectedHeaderNo(ByRef ref As String) As Long
        Dim selectedItemCollection As ListView.SelectedListViewItemCollection = headersListView.SelectedItems
        getSelectedHeaderNo = 0
        Dim h As ListViewItem
        For Each h In selectedItemCollection
            getSelectedHeaderNo = CLng(h.SubItems(8).Text)
            ref = h.SubItems(4).Text
        Next h
    End Function

    Private Sub headersListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles headersListView.SelectedIndexChanged

        splitsListView.Items.Clear()

        ' Any exception inside ends the listing silently, keeping whatever split rows were already
        ' added.
        Try

            Dim ref As String = ""
            ' Moves the shared header record to the selected header before following its link to
            ' the splits.
            oHeaderData.Read(getSelectedHeaderNo(ref))
            oSplitData = oHeaderData.Link
            oSplitData.MoveFirst()

            Do

                Dim splitsListViewItem As New ListViewItem
                splitsListViewItem.Text = oSplitData.Fields.Item("TRAN_NUMBER").Value
                splitsListViewItem.SubItems.Add(acc.trans.GetTransTypeName((oSplitData.Fields.Item("TYPE").Value)))
                splitsListViewItem.SubItems.Add(CDate(oSplitData.Fields.Item("Date").Value).ToShortDateString)
                splitsListViewItem.SubItems.Add(ref)
                splitsListViewItem.SubItems.Add(oSplitData.Fields.Item("Nominal_Code").Value)
                splitsListViewItem.SubItems.Add(oSplitData.Fields.Item("Details").Value)
                splitsListViewItem.SubItems.Add(String.Format("{0:###,###,##0.00}", CDbl(oSplitData.Fields.Item("Net_Amount").Value + _
                    oSplitData.Fields.Item("Tax_Amount").Value))) ' Split Amount.

                splitsListView.Items.Add(splitsListViewItem)
                splitsListViewItem = Nothing

                ' Each split's usage records follow it as indented child rows with blank type,
                ' nominal and split-amount cells.
                oUsageData = oSplitData.Link
                If oUsageData.MoveFirst Then
                    Do

                        splitsListViewItem = New ListViewItem
                        splitsListViewItem.Text = "  |___ "
                        splitsListViewItem.SubItems.Add(" ")
                        splitsListViewItem.SubItems.Add(CDate(oUsageData.Fields.Item("Date").Value).ToShortDateString)
                        splitsListViewItem.SubItems.Add(oUsageData.Fields.Item("Reference").Value)
                        splitsListViewItem.SubItems.Add(" ")
                        splitsListViewItem.SubItems.Add(oUsageData.Fields.Item("Details").Value)
                        splitsListViewItem.SubItems.Add(" ")
                        ' Unlike the split amount, the usage amount is added without number
                        ' formatting.
                        splitsListViewItem.SubItems.Add(CDbl(oUsageData.Fields.Item("Amount").Value))

                        splitsListView.Items.Add(splitsListViewItem)
                        splitsListViewItem = Nothing

                    Loop Until Not oUsageData.MoveNext
                End If

            Loop Until Not oSplitData.MoveNext

        Catch
        End Try

    End Sub

    Private Sub closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        QueryData()
    End Sub

    Public Sub QueryData()

        ' Disabling the timer means a tick triggers only one load.
        Timer1.Enabled = False
        Dim FilterOustanding As Boolean = False
        FilterOustanding = CheckOS.Checked

        If IsCustomer Then

            oSalesRecord = ws.CreateObject("SalesRecord")
            oSalesRecord.Fields.Item("Account_Ref").Value = AccCode
            ' Find locates the account by the Account_Ref value set just before.
            oSalesRecord.Find(False)
            AccBalance = oSalesRecord.Fields.Item("BALANCE").Value
            AccCreditLimit = oSalesRecord.Fields.Item("CREDIT_LIMIT").Value
            AccAvailableCredit = AccCreditLimit - AccBalance
            Me.Text = oSalesRecord.Fields.Item("Name").Value & " Bal:" & Format(AccBalance, "#,##0.00") & " Av:" & Format(AccAvailableCredit, "#,##0.00")

            Dim T1 As Double = 0
            Dim T2 As Double = 0
            Dim T3 As Double = 0
            Dim T4 As Double = 0
            Dim T5 As Double = 0
            Dim S As String = ""
            ' Ages the customer's debt in 30, 60, 90 and 120 day bands. Only the summary text S is
            ' shown, and the band totals T1 to T5 are not used.
            acc.customer.GetAgedDebt(AccCode, T1, T2, T3, T4, T5, 30, 60, 90, 120, S, False)
            txtSummary.Text = S

        Else

            oPurRecord = ws.CreateObject("PurchaseRecord")
            oPurRecord.Fields.Item("Account_Ref").Value = AccCode
            oPurRecord.Find(False)
            AccBalance = oPurRecord.Fields.Item("BALANCE").Value
            AccCreditLimit = oPurRecord.Fields.Item("CREDIT_LIMIT").Value
            AccAvailableCredit = AccCreditLimit - AccBalance
            Me.Text = oPurRecord.Fields.Item("Name").Value & " Bal:" & Format(AccBalance, "#,##0.00") & " Av:" & Format(AccAvailableCredit, "#,##0.00")
            ' Suppliers get no aged summary, so any earlier text is cleared.
            txtSummary.Text = ""

        End If

        GetHeaders(FilterOustanding)
        headersListView.Focus()
        ' Selecting the first header raises SelectedIndexChanged, which fills the split list
        ' straight away.
        If headersListView.Items.Count > 0 Then
            headersListView.Items(0).Selected = True
        End If

    End Sub

    Private Sub splitsLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles splitsLabel.Click

    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the form and its record objects can be shown again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    Private Sub splitsListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles splitsListView.SelectedIndexChanged

    End Sub

    Private Sub txtSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSummary.Click

    End Sub

    ''' <summary>
    ''' Called with -1 when the form loses focus and with 0 when it loads, so the outstanding-only
    ''' check box is persisted under the ShwLedger settings section.
    ''' </summary>
    Private Sub frmShowLedger_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        LoadOrSaveFormText(-1)
    End Sub

    Private Sub frmShowLedger_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadOrSaveFormText(0)
    End Sub

    Public Sub LoadOrSaveFormText(SaveFlg As Integer)
        Dim settingsRegSection As String = settingsRegNameOnServer & "\Settings\ShwLedger\"
        Tools.Registry.MakeTxtPersistant(SaveFlg, CheckOS, settingsRegSection, zzStuff.zzzRegistrySettings.fieldType.checkBox, True)
    End Sub

    ''' <summary>
    ''' Changing the filter reloads the account and rebuilds both lists.
    ''' </summary>
    Private Sub CheckOS_CheckedChanged(sender As Object, e As EventArgs) Handles CheckOS.CheckedChanged
        QueryData()
    End Sub

End Class
