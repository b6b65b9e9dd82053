' Dialog for choosing which fields the current export table outputs. On load, every mapped field
' is listed as "name - description", and a field is ticked when its name is already in the table's
' column list. On confirm, the ticked names are written to returnedColumns as a comma-wrapped
' list, which the caller reads after the dialog closes. Button1 returns every listed name rather
' than only the ticked ones, and Button4 closes without changing the result.
Imports System.Windows.Forms

Public Class frmSelectCols
    Public tableName As String
    Dim mappings As exportfieldMappingInfoClass = New exportfieldMappingInfoClass
    Public returnedColumns As String = ""
    Private Sub frmSelectCols_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        loadExportColumnsToCheckListBox(CheckedListBox1, tableName)
        labalBottom.Text = ""
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        returnedColumns = saveExportColumnsFromCheckListBox(CheckedListBox1)
        ' Closing a dialog keeps the form object, so the caller can still read returnedColumns;
        ' Cancel leaves it unchanged.
        Me.Close()
    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        listboxHasChanged()

    End Sub
    Public Sub listboxHasChanged()

    End Sub

    Public Function loadExportColumnsToCheckListBox(listBox As CheckedListBox, tableName As String) As Boolean
        export.settings.exporttables.LoadRecsIfNeedBe(False)
        Dim ret As Boolean
        ' Wrapping the stored column list in commas lets the check below match whole names only,
        ' so "ID" is not ticked just because "CustID" is listed.
        Dim fc As String = "," & export.settings.exporttables.GetColumns() & ","
        mappings.ReadInSettingsFromAccessDB(DBConnectionString, export.settings.exporttables.currentRec.LinkToTagsTable, export.settings.exporttables.currentRec.ExportTagNo, "", export.settings.exporttables.currentRec.LinkToTagsTableModuleFilter, True)

        For Each x In mappings.exportFieldMappingInfo
            Dim ischecked As Boolean = False
            If fc.Contains("," & x.Value.PostransName & ",") Then ischecked = True

            listBox.Items.Add(x.Value.PostransName & " - " & x.Value.Description, ischecked)
        Next
        Return ret

    End Function
    Public Function saveExportColumnsFromCheckListBox(listBox As CheckedListBox, Optional AddAll As Boolean = False) As String
        export.settings.exporttables.LoadRecsIfNeedBe(False)
        Dim ret As String = ""

        If AddAll = True Then
            For Each x As String In listBox.Items

                Dim a As String = x.ToString
                ' Only the text before the first space is kept, which is the field name that
                ' precedes " - " in each list entry.
                Dim z As String = Tools.Text.ExtractFirstWord(a, " ", 0)
                ret &= Trim(z) & ","
            Next
        Else
            For Each x As String In listBox.CheckedItems

                Dim a As String = x.ToString
                Dim z As String = Tools.Text.ExtractFirstWord(a, " ", 0)
                ret &= Trim(z) & ","
            Next
        End If
        ' The leading comma plus each trailing comma gives ",A,B," for items A and B, or just ","
        ' when nothing is chosen.
        Return "," & ret
    End Function

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        returnedColumns = saveExportColumnsFromCheckListBox(CheckedListBox1, True)
        Me.Close()
    End Sub
End Class
