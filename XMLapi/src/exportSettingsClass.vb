' Reads and writes the export settings file and mirrors the selected-table list to and from a
' checked list box. SetSettingsFolderAndName must run before load or save, because both build the
' file path from the two private fields it sets. load parses the general, sftpUpload and criteria
' sections into general, exportToSFTP and the per-table criteria held in exporttables. save writes
' the same section and attribute names back, so the two methods must change together.
' selectedTableList is the shared state between the file and the list box: a comma-wrapped string
' of table codes.
Imports Globals

Public Class exportSettingsClass   ' ExportSettings saves the settings. but the settings are just the data. use LoadedExportSettings in order to appky it to the range/common ranges etc.
    Inherits xmlSettingsClass
    ''' <summary>
    ''' Joined with a backslash to FileNameOfMainSettings to form the settings path; empty until
    ''' SetSettingsFolderAndName is called.
    ''' </summary>
    Private settingsFolder As String = ""
    Private FileNameOfMainSettings As String = ""

    Public Class generalClass
        Public CSVFilePath As String = ""
        Public CompanyCodes As String = ""
        ''' <summary>
        ''' Kept wrapped in commas, e.g. ",customer,supplier,", so a code can be matched whole by
        ''' searching for "," &amp; code &amp; ",".
        ''' </summary>
        Public selectedTableList As String = ""   ' currency,tax,country,nominal,department,customer,supplier,project,transHist,transHistSplit
        Public sinceXdays As Long = 2
        Public andAllOutstanding As Boolean
        Public exportFormat_dp As Long = 2 ' in case of showAs0.00
        Public exportFormat_True As String = ""
        Public exportFormat_False As String = ""
        Public exportFormat_Date As String = ""
    End Class

    Public Class exportTOSFTPClass
        Public HostName As String = ""
        Public UserName As String = ""
        Public Password As String = ""
        Public folder As String = ""
        Public Port As String = ""
        Public useSSH As String = ""
        Public enabled As Boolean = False
    End Class

    Public general As New generalClass
    Public exporttables As New exportTablesClass
    Public exportToSFTP As New exportTOSFTPClass


    Public Sub SetSettingsFolderAndName(folder As String, FileNameOfMainSettings_ As String)
        settingsFolder = folder
        FileNameOfMainSettings = FileNameOfMainSettings_

    End Sub

    Public Sub load()
        Dim fileContents As String = ""

        ' When the file is missing, the error is logged but parsing still goes ahead on empty
        ' contents instead of returning.
        If My.Computer.FileSystem.FileExists(settingsFolder & "\" & FileNameOfMainSettings) Then
            Tools.file.ReadFileToText(settingsFolder & "\" & FileNameOfMainSettings, fileContents)
        Else
            Dim MsgStr As String = ("Error loading settings from " & settingsFolder & "\" & FileNameOfMainSettings & vbCrLf & "ErrorMessage: " & Err.Description)
            Status.LogAndRecordErrorMessage(MsgStr, "")
        End If

        Dim generalSection As String = Tools.Tags.xmlGetAttribute(fileContents, "general", "", False)
        Dim sftpUploadSection As String = Tools.Tags.xmlGetAttribute(fileContents, "sftpUpload", "", False)
        Dim criteria As String = Tools.Tags.xmlGetAttribute(fileContents, "criteria", "", False)


        With general

            .CSVFilePath = Tools.Tags.xmlGetAttribute(generalSection, "CSVFilePath", "", False)
            .CompanyCodes = Tools.Tags.xmlGetAttribute(generalSection, "CompanyCodes", "", False)

            ' The default is comma-wrapped, in the same form that saveExportTablesFromCheckListBox
            ' produces.
            .selectedTableList = Tools.Tags.xmlGetAttribute(generalSection, "selectedTableList", ",currency,tax,country,nominal,department,customer,supplier,priceLists,prices,productlevel,product,project,transHist,transHistSplit,", False)
            .sinceXdays = Tools.Tags.xmlGetAttribute(generalSection, "sinceXdays", "30", False)
            ' The string results are assigned to Long and Boolean fields through VB's implicit
            ' conversion, so the default "-1" becomes True and "0" becomes False.
            .andAllOutstanding = Tools.Tags.xmlGetAttribute(generalSection, "andAllOutstanding", "-1", False)
            .exportFormat_dp = Tools.Tags.xmlGetAttribute(generalSection, "exportFormat_dp", "2", False) ' in case of showAs0.00
            .exportFormat_True = Tools.Tags.xmlGetAttribute(generalSection, "exportFormat_True", "1", False)
            .exportFormat_False = Tools.Tags.xmlGetAttribute(generalSection, "exportFormat_False", "0", False)
            .exportFormat_Date = Tools.Tags.xmlGetAttribute(generalSection, "exportFormat_Date", "yyyy-MM-dd", False)

        End With

        With exportToSFTP
            .HostName = Tools.Tags.xmlGetAttribute(sftpUploadSection, "HostName", "", False)
            .UserName = Tools.Tags.xmlGetAttribute(sftpUploadSection, "UserName", "", False)
            ' The final True is passed only for the password, here and in save, so reading and
            ' writing treat that value the same way.
            .Password = Tools.Tags.xmlGetAttribute(sftpUploadSection, "Password", "", True)
            .folder = Tools.Tags.xmlGetAttribute(sftpUploadSection, "folder", "", False)
            .Port = Tools.Tags.xmlGetAttribute(sftpUploadSection, "Port", "", False)
            .useSSH = Tools.Tags.xmlGetAttribute(sftpUploadSection, "useSSH", "0", False)
            .enabled = Tools.Tags.xmlGetAttribute(sftpUploadSection, "enabled", "0", False)
        End With

        ' The loop expects each call to give the next criteriaRec section. It stops once the
        ' result is shorter than 5 characters, which includes an empty result.
        Dim criteriaRec As String = Tools.Tags.HTMLGetSectionFromTag("criteriaRec", criteria, "", -1)
        Do Until Len(criteriaRec) < 5

            Dim codeName As String = Tools.Tags.xmlGetAttribute(criteriaRec, "codename", "", False)
            ' loadByCode makes the matching table currentRec. Criteria whose codename matches no
            ' known table are skipped.
            If exporttables.loadByCode(codeName) Then
                Dim c As New exportTablesClass.exportTableCriteriaRecClass
                With c
                    .Comparison = Tools.Tags.xmlGetAttribute(criteriaRec, "Comparison", "", False)
                    .ConField = Tools.Tags.xmlGetAttribute(criteriaRec, "ConField", "", False)
                    .ConValue = Tools.Tags.xmlGetAttribute(criteriaRec, "ConValue", "", False)
                    ' Built here rather than saved, e.g. ConValue "a,b" gives ",A,B,", so a value
                    ' can be matched whole and without regard to case.
                    .ConValueList = UCase("," & .ConValue & ",")
                    .Columns = Tools.Tags.xmlGetAttribute(criteriaRec, "Columns", "", False)
                End With
                ' Replaces any criteria the record already held.
                exporttables.currentRec.criteria = c
            End If

            criteriaRec = Tools.Tags.HTMLGetSectionFromTag("criteriaRec", criteria, "", -1)

        Loop

    End Sub

    Public Sub save()
        Try
            Dim sb As New System.Text.StringBuilder

            ' Section and attribute names must match those that load reads.
            sb.AppendLine("<?xml version=""1.0""?>")
            sb.AppendLine("<XML_API_ExportSettings>")

            sb.AppendLine("  <general>")
            Tools.Tags.xmlAddAttribute(sb, "CSVFilePath", general.CSVFilePath, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "CompanyCodes", general.CompanyCodes, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "selectedTableList", general.selectedTableList, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "sinceXdays", general.sinceXdays, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "andAllOutstanding", general.andAllOutstanding, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "exportFormat_dp", general.exportFormat_dp, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "exportFormat_True", general.exportFormat_True, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "exportFormat_False", general.exportFormat_False, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "exportFormat_Date", general.exportFormat_Date, 2, False)
            sb.AppendLine("  </general>")

            sb.AppendLine("  <sftpUpload>")
            Tools.Tags.xmlAddAttribute(sb, "HostName", exportToSFTP.HostName, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "UserName", exportToSFTP.UserName, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "Password", exportToSFTP.Password, 2, True)
            Tools.Tags.xmlAddAttribute(sb, "folder", exportToSFTP.folder, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "Port", exportToSFTP.Port, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "useSSH", exportToSFTP.useSSH, 2, False)
            Tools.Tags.xmlAddAttribute(sb, "enabled", exportToSFTP.enabled, 2, False)
            sb.AppendLine("  </sftpUpload>")

            sb.AppendLine("  <criteria>")
            exporttables.loadByCode(False)
            Dim nextcode As String = ""

            Do While exporttables.loadNextCode(nextcode)
                ' Passes the current codename back into loadNextCode so that the next call moves
                ' on from this record.
                nextcode = exporttables.currentRec.codename
                ' Tables without criteria are left out of the file, so after load they still have
                ' none.
                If Not IsNothing(exporttables.currentRec.criteria) Then   ' so only save the ones which have been set up. in *a in case the BC adds new tables in the future

                    sb.AppendLine("  <criteriaRec>")
                    Tools.Tags.xmlAddAttribute(sb, "codename", exporttables.currentRec.codename, 3, False)
                    With exporttables.currentRec.criteria
                        Tools.Tags.xmlAddAttribute(sb, "Comparison", .Comparison, 3, False)
                        Tools.Tags.xmlAddAttribute(sb, "ConField", .ConField, 3, False)
                        Tools.Tags.xmlAddAttribute(sb, "ConValue", .ConValue, 3, False)
                        Tools.Tags.xmlAddAttribute(sb, "Columns", .Columns, 3, False)
                    End With
                    sb.AppendLine("  </criteriaRec>")
                End If
            Loop
            sb.AppendLine("  </criteria>")

            sb.AppendLine("</XML_API_ExportSettings>")

            ' Any exception while building or writing the text is caught below and logged, and
            ' nothing is raised to the caller.
            Tools.file.WriteTextToFile(settingsFolder & "\" & FileNameOfMainSettings, sb.ToString, -1, -1)

        Catch ex As Exception
            Dim MsgStr As String = ("Error saving settings to " & settingsFolder & "\" & FileNameOfMainSettings & vbCrLf & "ErrorMessage: " & Err.Description)
            Status.LogAndRecordErrorMessage(MsgStr, "")

        End Try
    End Sub

    Public Function howManySelected() As Long
        ' Empty entries from the wrapping commas are dropped, e.g. ",tax,customer," counts as 2.
        Dim c As String() = general.selectedTableList.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        Return c.Length
    End Function

    Public Function loadExportTablesToCheckListBox(listBox As System.Windows.Forms.CheckedListBox) As Boolean
        exporttables.LoadRecsIfNeedBe(False)
        Dim result As Boolean


        ' The items are added in the order the list gives them.
        For Each r As KeyValuePair(Of String, exportTablesClass.exportTableRecClass) In exporttables.exportList    ' do we need to order by command ? or just leave as they are

            Dim theTicked As Boolean = False
            ' Matching on the comma-wrapped code stops one code from matching inside a longer
            ' code.
            If general.selectedTableList.Contains("," & r.Value.codename & ",") Then theTicked = True
            Dim ExtraIndent As String = ""
            If r.Value.indent Then ExtraIndent = "  "
            ' Item text is the title, a run of spaces, then "|" and the codename. The save method
            ' relies on this layout to get the code back.
            listBox.Items.Add(ExtraIndent & r.Value.title & "                                                       |" & r.Value.codename, theTicked)

        Next

        Return result

    End Function

    Public Function saveExportTablesFromCheckListBox(listBox As System.Windows.Forms.CheckedListBox) As Boolean
        exporttables.LoadRecsIfNeedBe(False)

        Dim result As Boolean
        Dim tableListToReturn As String = ""

        For Each itemChecked As String In listBox.CheckedItems
            Dim s As String = itemChecked.ToString
            ' The text after the last "|" is the codename. Trim removes any spaces around it.
            Dim s2 As String = Tools.Text.ExtractLastWord(s, "|", 0)
            tableListToReturn &= Trim(s2) & ","
        Next
        ' Each code was followed by a comma, so adding a leading comma gives the wrapped form,
        ' e.g. ",tax,customer,". With nothing checked the result is ",".
        general.selectedTableList = "," & tableListToReturn

        Return result

    End Function
End Class
