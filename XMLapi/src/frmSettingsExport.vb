' Edits the export configuration in a dialog. saveAndLoad moves every value between the form's
' controls and the export and system settings objects, in the direction its flag chooses, and
' writes both stores when saving. Picking a table in the checked list runs listboxHasChanged,
' which loads that table's record and lays out the condition and column controls. Edits to those
' controls run saveCriteria, which writes them back into the current record's criteria, or builds
' a new record through saveNewConditionRec when there is none. The OK paths check the company and
' folder, save, close, and can start an export at once.
Imports XMLapi.Globals

Public Class frmSettingsExport
    ''' <summary>
    ''' Set to "OK" or "Cancel" by the closing buttons so the caller can tell how the dialog ended;
    ''' it stays empty if the window is closed any other way.
    ''' </summary>
    Public ret As String = ""
    ''' <summary>
    ''' While True, saveCriteria returns at once; listboxHasChanged sets it around its own control
    ''' filling and clears it at the end.
    ''' </summary>
    Public inhibSave As Boolean = False
    ''' <summary>
    ''' Shown in LabelSelectedColumns when a table has no stored columns; saveCriteria and
    ''' saveNewConditionRec turn it back into an empty Columns value, so the placeholder text is
    ''' never stored.
    ''' </summary>
    Const presetText As String = "Preset List"

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Same checks and save as Button5, but without the prompt to export now.
        OKButton(False)
    End Sub

    ''' <summary>
    ''' One routine serves both directions: with saveFlg False each setGetAttribute call copies the
    ''' stored value into its control, and with True it copies the control into the setting. Adding
    ''' a field therefore needs a single line here that covers both load and save. Both stores are
    ''' written only after every control has been copied.
    ''' </summary>
    Public Sub saveAndLoad(saveFlg As Boolean)
        ' -------------------------EXPORT--------------------------
        If Not saveFlg Then
            export.settings.load()
            ' Populate list box
            export.settings.loadExportTablesToCheckListBox(CheckedListBox1)
        Else
            export.settings.saveExportTablesFromCheckListBox(CheckedListBox1)
        End If

        With SystemSettings.GeneralSetting
            SystemSettings.setGetAttribute(saveFlg, .ExportWhen1, txtWhen1)
            SystemSettings.setGetAttribute(saveFlg, .ExportWhen2, txtWhen2)
        End With

        With export.settings.general
            export.settings.setGetAttribute(saveFlg, .CSVFilePath, CSVFilePath)
            export.settings.setGetAttribute(saveFlg, .CompanyCodes, txtCompany)
            SystemSettings.setGetAttribute(saveFlg, .sinceXdays, TextSinceX)
            SystemSettings.setGetAttribute(saveFlg, .andAllOutstanding, CheckAndAllOutstanding)
            export.settings.setGetAttribute(saveFlg, .exportFormat_dp, exportFormat_dp)
            export.settings.setGetAttribute(saveFlg, .exportFormat_True, exportFormat_True)
            export.settings.setGetAttribute(saveFlg, .exportFormat_False, exportFormat_False)
            export.settings.setGetAttribute(saveFlg, .exportFormat_Date, exportFormat_Date)
        End With
        With export.settings.exportToSFTP
            export.settings.setGetAttribute(saveFlg, .HostName, Host)
            export.settings.setGetAttribute(saveFlg, .Port, Port)
            export.settings.setGetAttribute(saveFlg, .UserName, SFTPUserName)
            export.settings.setGetAttribute(saveFlg, .Password, SFTPPassword)
            export.settings.setGetAttribute(saveFlg, .folder, SFTPfolder)
            export.settings.setGetAttribute(saveFlg, .useSSH, CheckBoxSSH)
            export.settings.setGetAttribute(saveFlg, .enabled, InpSFTPonExport)
        End With
        '------------SAVE------------------------------------
        If saveFlg Then
            SystemSettings.save()
            export.settings.save()
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ret = "Cancel"
        ' Criteria edits go straight into the in-memory export records as controls change, so
        ' cancelling reloads the stored settings rather than just closing.
        export.settings.load()
        Me.Close()
    End Sub

    Private Sub frmSettingsExport_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Filling the controls raises TextChanged; listboxHasChanged below lets saveCriteria save again.
        inhibSave = True
        saveAndLoad(False)
        Me.Text = "Export Settings V" + Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".")
        LabelSelectedColumns.Text = ""
        ' Selecting the first entry requires the list to hold at least one table; the
        ' SelectedIndexChanged this raises already runs listboxHasChanged once, and the explicit
        ' call below runs it again.
        CheckedListBox1.SelectedIndex = 0

        listboxHasChanged()
    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        listboxHasChanged()
    End Sub

    ''' <summary>
    ''' Copies the condition and column controls into the current table's criteria. With the
    ''' condition group shown, it copies field, comparison, value, a comma-wrapped upper-case value
    ''' list and columns; with only the column button shown, it updates just Columns. A value of
    ''' "a,b" gives ConValueList ",A,B,", so each item has a comma on both sides.
    ''' </summary>
    Public Sub saveCriteria()
        Try
            If inhibSave Then Return
            If GroupBoxCondition.Visible Then
                If Not IsNothing(export.settings.exporttables.currentRec.criteria) Then
                    export.settings.exporttables.currentRec.criteria.ConField = ComboBoxCondition.Text
                    export.settings.exporttables.currentRec.criteria.Comparison = ComboBoxComparison.Text
                    export.settings.exporttables.currentRec.criteria.ConValue = TextConditionValue.Text
                    export.settings.exporttables.currentRec.criteria.ConValueList = "," + UCase(TextConditionValue.Text) + ","
                    If LabelSelectedColumns.Text = presetText Then
                        export.settings.exporttables.currentRec.criteria.Columns = ""
                    Else
                        export.settings.exporttables.currentRec.criteria.Columns = LabelSelectedColumns.Text

                    End If
                Else
                    saveNewConditionRec(True)
                End If

            Else
                If ButtonSelectedColumns.Visible Then
                    If Not IsNothing(export.settings.exporttables.currentRec.criteria) Then
                        If LabelSelectedColumns.Text = presetText Then
                            export.settings.exporttables.currentRec.criteria.Columns = ""
                        Else
                            export.settings.exporttables.currentRec.criteria.Columns = LabelSelectedColumns.Text

                        End If
                    Else
                        saveNewConditionRec(False)
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a fresh criteria record and attaches it to the current table record; the condition
    ''' fields are set only when hasCondition is True, while Columns is set either way.
    ''' </summary>
    Sub saveNewConditionRec(hasCondition As Boolean)
        Dim rec As New exportTablesClass.exportTableCriteriaRecClass

        With rec
            If hasCondition Then
                .ConField = ComboBoxCondition.Text
                .Comparison = ComboBoxComparison.Text
                .ConValue = TextConditionValue.Text
                .ConValueList = UCase("," + TextConditionValue.Text + ",")
            End If

            If LabelSelectedColumns.Text = presetText Then
                .Columns = ""
            Else
                .Columns = LabelSelectedColumns.Text
            End If

        End With
        export.settings.exporttables.currentRec.criteria = rec
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim fldr As New FolderBrowserDialog
        On Error Resume Next
        ' Starting the dialog at the current folder means a cancel hands back that same path, so
        ' the text box keeps its value.
        If My.Computer.FileSystem.DirectoryExists(CSVFilePath.Text) Then
            fldr.SelectedPath = CSVFilePath.Text
        End If
        fldr.ShowDialog()
        If fldr.SelectedPath <> "" Then
            CSVFilePath.Text = fldr.SelectedPath
        End If
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Settings are saved before the upload so it runs with the values now on screen, not the
        ' last stored ones.
        saveAndLoad(True)
        Me.Cursor = Cursors.WaitCursor
        If export.uploadSFTPFiles(True) Then
            Me.Cursor = Cursors.Default
            MsgBox("Run OK but check results")
        Else
            Me.Cursor = Cursors.Default
            MsgBox("Run Failed")
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ' Each accounts application picks a company through its own selection routine; only
            ' the returned company name is used, and the co and filepath outputs are not kept.
            Select Case settings.AccountsAppID
                Case "200STD", "200EXT"
                    Dim co As String = ""
                    Dim company As String = ""
                    Dim filepath As String = ""
                    sageOnLine.ShowCompanySelection(co, company, filepath)
                    ' This route reports failure through getLastErrorMessage rather than an
                    ' exception, so an error leaves the company field unchanged.
                    If sageOnLine.getLastErrorMessage <> "" Then
                        MsgBox("Error:" + sageOnLine.getLastErrorMessage)
                        Exit Sub
                    End If
                    If company <> "" Then txtCompany.Text = company
                Case "50"
                    Dim co As String = ""
                    Dim company As String = ""
                    Dim filepath As String = ""
                    ' The form is hidden while the selection dialog is open and shown again
                    ' afterwards; the Catch also calls Show, so an exception does not leave the
                    ' form hidden.
                    Me.Hide()
                    acc.ShowCompanySelection(co, company, filepath, False)
                    Me.Show()
                    ' A cancelled selection hands back no company and leaves the field as it was.
                    If company <> "" Then txtCompany.Text = company
                Case "200"
                    Dim co As String = ""
                    Dim company As String = ""
                    Dim filepath As String = ""
                    Me.Hide()
                    acc.ShowCompanySelection(co, company, filepath, False)
                    Me.Show()
                    ' A cancelled selection hands back no company and leaves the field as it was.
                    If company <> "" Then txtCompany.Text = company
            End Select
        Catch ex As Exception
            MsgBox("Error:" + ex.Message)
            Me.Show()
        End Try

    End Sub

    Private Sub TextConditionValue_TextChanged(sender As Object, e As EventArgs) Handles TextConditionValue.TextChanged
        saveCriteria()
    End Sub

    Private Sub ComboBoxComparison_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxComparison.TextChanged
        saveCriteria()
    End Sub

    Private Sub ComboBoxCondition_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxCondition.TextChanged
        saveCriteria()
    End Sub

    Private Sub TextSinceX_TextChanged(sender As Object, e As EventArgs) Handles TextSinceX.TextChanged
        saveCriteria()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        OKButton(True)
    End Sub

    ''' <summary>
    ''' Needs a company and an export folder, showing a message and keeping the form open if either
    ''' is empty. Otherwise it marks the result OK, saves everything and closes. With runnow True it
    ''' then asks for a day count, defaulting to sinceXdays. A numeric answer becomes the override
    ''' for the next export; a non-numeric or cancelled (empty) answer skips the export.
    ''' </summary>
    Sub OKButton(runnow As Boolean)
        If txtCompany.Text = "" Then
            MsgBox("Please select a Sage Company.", MsgBoxStyle.Critical, ApplicationName)
            Exit Sub
        End If
        If CSVFilePath.Text = "" Then
            MsgBox("Please select Export Directory.", MsgBoxStyle.Critical, ApplicationName)
            Exit Sub
        End If
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"

            Case "50"

            Case "200"

        End Select


        ret = "OK"
        saveAndLoad(True)
        Me.Close()

        If runnow Then
            Dim daysBack As String = InputBox("Export Transaction X days back (1 for all):", "Export Now", export.settings.general.sinceXdays)
            If IsNumeric(daysBack) Then
                ' An answer of "30" is stored and, being above zero, asks the main form to react
                ' with "1"; "0" is stored but starts nothing.
                export.overideNumberOfMonthOnNextExport = daysBack
                If export.overideNumberOfMonthOnNextExport > 0 Then
                    MainForm.reactToChange("1")

                End If
            End If
        End If
    End Sub


    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        ' Opens the .NET reference for custom date and time format strings in the default browser.
        Tools.Internet.OpenURLInBrowser("https://docs.microsoft.com/en-us/dotnet/standard/base-types/custom-date-and-time-format-strings")
    End Sub

    Private Sub ButtonSelectedColumns_Click(sender As Object, e As EventArgs) Handles ButtonSelectedColumns.Click
        Dim frm As New frmSelectCols
        ' The list entry carries the table code after the "|" separator; that part becomes the
        ' picker's table name, while ExtractCode of the same text gives the window title.
        frm.tableName = Tools.Text.ExtractLastWord(CheckedListBox1.Text, "|", 0)
        frm.Text = "Select fields for " + Tools.Text.ExtractCode(CheckedListBox1.Text, False, "|")
        frm.ShowDialog()
        ' Whatever the picker returns replaces the label, and saveCriteria then stores it;
        ' inhibSave is already False by this point, so the change is kept.
        LabelSelectedColumns.Text = frm.returnedColumns

        saveCriteria()
    End Sub

    ''' <summary>
    ''' Loads the selected table by its code into currentRec and lays out the controls for it. The
    ''' column button shows only if Options contains "C", and the label shows the stored columns or
    ''' the placeholder. The condition group shows only when ConditionColumns is not empty. Both
    ''' combo lists are rebuilt from comma lists with empty entries dropped, so "a,,b" gives two
    ''' items.
    ''' </summary>
    Public Sub listboxHasChanged()
        export.settings.exporttables.loadByCode(Tools.Text.ExtractLastWord(CheckedListBox1.Text, "|", 0))
        Dim options As String = export.settings.exporttables.currentRec.Options
        Dim ConditionColumns As String = export.settings.exporttables.currentRec.ConditionColumns
        Dim ConditionValues As String = export.settings.exporttables.currentRec.ConditionValues
        '---------------- TABLES ---------------------
        inhibSave = True
        LabelComment.Text = export.settings.exporttables.currentRec.comment.Replace("<br>", vbCrLf)
        ButtonSelectedColumns.Visible = False
        If export.settings.exporttables.currentRec.Options.Contains("C") Then
            ButtonSelectedColumns.Visible = True
        End If
        LabelSelectedColumns.Text = export.settings.exporttables.GetColumns()
        If LabelSelectedColumns.Text = "" Then
            LabelSelectedColumns.Text = presetText
        End If
        If ConditionColumns <> "" Then
            GroupBoxCondition.Visible = True
            ComboBoxCondition.Items.Clear()
            Dim words As String() = ConditionColumns.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            ComboBoxCondition.Items.AddRange(words)
            ComboBoxComparison.Items.Clear()
            Dim Compwords As String() = ConditionValues.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            ComboBoxComparison.Items.AddRange(Compwords)
            If Not IsNothing(export.settings.exporttables.currentRec.criteria) Then
                ComboBoxCondition.Text = export.settings.exporttables.currentRec.criteria.ConField
                ComboBoxComparison.Text = export.settings.exporttables.currentRec.criteria.Comparison
                TextConditionValue.Text = export.settings.exporttables.currentRec.criteria.ConValue
            Else
                ' With no criteria yet, the controls default to an empty field and "equal"; no
                ' record is created until the user edits a control.
                ComboBoxCondition.Text = ""
                ComboBoxComparison.Text = "equal"
                TextConditionValue.Text = ""
            End If
        Else
            GroupBoxCondition.Visible = False
        End If
        inhibSave = False
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The timer only switches itself off on its first tick.
        Timer1.Enabled = False
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Opens a fixed help page in the default browser, as Button12 below also does.
        Tools.Internet.OpenURLInBrowser("http://www.welnenex.co.uk/XML-API/XML-API-for-Sage-50/Export-Data-Pro")
    End Sub

    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Tools.Internet.OpenURLInBrowser("https://www.welnenex.co.uk/XML-API/XML-API-for-Sage-50/User-Guide/SFTP")

    End Sub
End Class
