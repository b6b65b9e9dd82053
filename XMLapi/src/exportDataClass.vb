' Exports data from each configured company to CSV files and can then upload them by SFTP.
' exportDataForHour drives a run: it clears the export directory, opens each company code in turn,
' records it in lastOLECode, and calls exportTablesOfCompany. That method walks the table list
' held by exportTablesClass and exports each selected table to a file named by getFilename.
' exportTablesClass loads the list from the settings database into exportList and hands out one
' record at a time through currentRec, so loadNextCode must be given the codename it produced
' last. Only the "50" application ID exports any tables; for "200STD" and "200EXT" every table is
' skipped.
Imports System.Data.OleDb

Public Class exportDataClass
    Public settings As New exportSettingsClass
    Public fieldMappingInfo As New exportfieldMappingInfoClass

    Public overideNumberOfMonthOnNextExport As Long = 0
    ''' <summary>
    ''' Code of the company most recently opened without error; getFilename uses it as the file name
    ''' prefix, so it must be set before that company's tables are exported.
    ''' </summary>
    Dim lastOLECode As String = ""

    ''' <summary>
    ''' Replaces both objects with new instances, so anything cached in the old ones is dropped.
    ''' </summary>
    Public Sub ResetAllCache()
        settings = Nothing
        settings = New exportSettingsClass
        fieldMappingInfo = Nothing
        fieldMappingInfo = New exportfieldMappingInfoClass
    End Sub

    ''' <summary>
    ''' Returns whatever ExecuteProcessWithLongName returns for the configured host and user, or 0
    ''' after logging if any exception is raised. It reads export.settings rather than this
    ''' instance's settings.
    ''' </summary>
    Function uploadSFTPFiles(onTest As Boolean) As Integer
        Try
            With export.settings.exportToSFTP
                Dim st As String = .HostName & " " & .UserName
                Return ExecuteProcessWithLongName(.HostName, .UserName, -1, -1)
            End With
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("ErrorMessage: uploadSFTPFiles " & ex.Message, "")
            Return 0
        End Try
    End Function
    Public Sub exportDataForHour(exportNo As Long, AccountsAppID As String)
        Try
            ' Called for its side effect: loadByCode goes through LoadRecsIfNeedBe, which fills
            ' the table list from the settings database when it is still empty.
            settings.exporttables.loadByCode(False)
            Dim exSage50 As New exportSage50

            ' Empty entries are dropped, so "A,,B," gives the two codes A and B.
            Dim CodeNames = settings.general.CompanyCodes.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            If CodeNames.Length = 0 Then Status.LogAndRecordErrorMessage("No Company defined to export data from.", "") : Exit Sub
            If export.settings.general.CSVFilePath = "" Then Status.LogAndRecordErrorMessage("No Export directory defined", "") : Exit Sub
            Tools.file.CheckDirectoryExistsOrCreate(export.settings.general.CSVFilePath)
            ' The directory is emptied before any company is exported, so it holds only this run's
            ' files when finished.txt is written.
            Tools.file.DeleteAllFilesInDirWith(export.settings.general.CSVFilePath, "*.*")

            For Each thisCode In CodeNames
                Dim compName = OpenCloseSDKTimer.OpenToolkit(thisCode, SystemSettings.GeneralSetting.UserName, SystemSettings.GeneralSetting.Password)
                ' An empty name or one starting with "#INVALID" counts as a failed open; the error
                ' is logged and the loop goes on to the next code.
                If Not compName = "" And Not compName.StartsWith("#INVALID") Then
                    lastOLECode = thisCode

                    Status.LogAndRecordActivityMessage("Export Company " & thisCode & ", " & compName)
                    Select Case AccountsAppID
                        Case "200STD", "200EXT"

                        Case "50"
                            If Not acc.isDemoCompany Then
                                ' For a non-demo company without a Pro license, Exit For stops all
                                ' remaining companies, but the run still goes on to the end step
                                ' and finished.txt.
                                If Not registration.IsPro Then Status.LogAndRecordActivityMessage("You need a Pro license to export Data") : MsgBox("You need a Pro license to export Data", MsgBoxStyle.Critical, ApplicationName) : registrationV2.openAccountInBrowser() : Exit For
                            End If
                    End Select

                    exportTablesOfCompany(exportNo, AccountsAppID, exSage50)
                Else
                    Status.LogAndRecordErrorMessage("Company code '" & thisCode & "' could not be opened for Export user name " & XMLapi.SystemSettings.GeneralSetting.UserName & " passwords must be same for all companies", "")
                End If
            Next
            Select Case AccountsAppID
                Case "200STD", "200EXT"

                Case "50"
                    ' A single "doAllStuffAtEnd" call is made after all companies, with an empty
                    ' file name.
                    exSage50.exportDataForHourAndCode50(exportNo, "doAllStuffAtEnd", "")

            End Select
            ' Written only after every company has been exported; an exception earlier jumps to
            ' the Catch, so this file never appears for a failed run.
            Tools.file.WriteTextToFile(export.settings.general.CSVFilePath & "\finished.txt", "Export has finished OK if this file exists", -1, -1)
            Status.LogAndRecordActivityMessage("Finished Export")
            ' The upload comes after finished.txt, so that file is part of the directory when it
            ' is uploaded.
            If export.settings.exportToSFTP.enabled Then uploadSFTPFiles(False)
            exSage50 = Nothing
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("ErrorMessage: " & ex.Message & vbCrLf & vbCrLf & " at Possition " & LastErrorPosition & vbCrLf & " at Possition2 " & LastErrorPosition2, "")
        End Try
    End Sub

    ''' <summary>
    ''' Exports the ticked tables of the company just opened, once it has passed the Pro check.
    ''' </summary>
    Sub exportTablesOfCompany(exportNo As Long, AccountsAppID As String, exSage50 As exportSage50)
        Dim codename = ""
        ' Starting from "" makes loadNextCode return the first record; each later call passes the
        ' codename just read, and the loop ends when no record follows it.
        While settings.exporttables.loadNextCode(codename)
            codename = settings.exporttables.currentRec.codename

            ' selectedTableList must wrap every code in commas: with ",SALES,PURCH," the code
            ' SALES matches, while SAL does not.
            If settings.general.selectedTableList.Contains("," & codename & ",") Then


                Select Case AccountsAppID
                    Case "200STD", "200EXT"
                        Continue While
                    Case "50"
                        ' The general format settings are copied onto acc before each table's
                        ' export call.
                        acc.exportFormat_dp = export.settings.general.exportFormat_dp
                        acc.exportFormat_True = export.settings.general.exportFormat_True
                        acc.exportFormat_False = export.settings.general.exportFormat_False
                        acc.exportFormat_Date = export.settings.general.exportFormat_Date
                        exSage50.exportDataForHourAndCode50(exportNo, codename, getFilename(codename))

                End Select
            End If

        End While
    End Sub

    ''' <summary>
    ''' For example, with CSVFilePath "C:\Exports", lastOLECode "CO1" and table "SALES", this gives
    ''' "C:\Exports\CO1_SALES.csv".
    ''' </summary>
    Function getFilename(thisCodeName As String) As String
        getFilename = settings.general.CSVFilePath & "\" & lastOLECode & "_" & thisCodeName & ".csv"
    End Function
End Class

#Region "tables"

Public Class exportTablesClass
    ''' <summary>
    ''' Record chosen by loadByCode or loadNextCode; it becomes Nothing after loadByCode fails to
    ''' find a code.
    ''' </summary>
    Public currentRec As New exportTableRecClass
    ''' <summary>
    ''' Keyed by codename, so each code appears only once; its order is the order in which records
    ''' were added.
    ''' </summary>
    Public exportList As New Dictionary(Of String, exportTableRecClass)
    Public recLastPos As New exportRecLastPosClass

    Public Class exportRecLastPosClass
        Public Description As String = ""
        Public codename As String = ""
        Public t1 As String = ""
        Public t2 As String = ""
        Public t3 As String = ""
        Public t4 As String = ""
        Public t5 As String = ""
    End Class
    Public Class exportTableRecClass
        Public codename As String = ""
        Public title As String = ""
        Public Options As String = ""
        Public DefaultColumns As String = ""
        Public comment As String = ""
        Public ExportTagNo As Long = 0
        Public Free As Boolean = False
        Public indent As Boolean = False
        Public ConditionColumns As String = ""
        Public ConditionValues As String = ""
        ''' <summary>
        ''' LoadRecsIfNeedBe never sets this, so it can be Nothing; GetColumns allows for that.
        ''' </summary>
        Public criteria As exportTableCriteriaRecClass
        Public LinkToTagsTable As String = ""
        Public LinkToTagsTableModuleFilter As String = ""


    End Class

    Public Class exportTableCriteriaRecClass
        Public ConField As String = ""
        Public Comparison As String = ""
        Public ConValue As String = ""
        Public ConValueList As String = ""
        Public Columns As String = ""
    End Class

    ''' <summary>
    ''' Uses the criteria's Columns when criteria is set and Columns is not empty, and
    ''' DefaultColumns otherwise. It reads the record held in export.settings.exporttables, not this
    ''' instance.
    ''' </summary>
    Public Function GetColumns() As String
        Dim ret = ""
        If Not IsNothing(export.settings.exporttables.currentRec.criteria) Then
            ret = export.settings.exporttables.currentRec.criteria.Columns
            If ret = "" Then ret = export.settings.exporttables.currentRec.DefaultColumns
        Else
            ret = export.settings.exporttables.currentRec.DefaultColumns
        End If
        Return ret
    End Function

    Sub LoadRecsIfNeedBe(forceRead As Boolean)
        ' A list that is already loaded is kept unless forceRead is True.
        If exportList.Count > 0 And forceRead = False Then Exit Sub
        Dim DBConnection As New OleDbConnection(DBConnectionString)
        Try
            DBConnection.Open()
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Error in opening settings DB " & DBConnectionString & vbCrLf & "ErrorMessage: " & Err.Description, "")
            ' If the database can't be opened, the error is logged and the list is left as it was.
            Exit Sub
        End Try

        Dim sqlQuery = ""
        sqlQuery = "SELECT [XML API Export].* FROM [XML API Export] WHERE PkID=? and Hidden=0 order by [Order];"
        Dim command As OleDbCommand = New OleDbCommand(sqlQuery, DBConnection)
        ' OleDb fills "?" parameters by position, so only the order of AddWithValue calls matters
        ' and the name is ignored.
        command.Parameters.AddWithValue("@PkID", settings.AccountsAppID)
        Dim objectReader As OleDbDataReader = command.ExecuteReader()
        Try
            While objectReader.Read() = True
                Dim rec As New exportTableRecClass
                With rec
                    ' These three columns are read without a DBNull check, so a null in any of
                    ' them raises an exception, which the Catch below logs before it ends the
                    ' load.
                    .ExportTagNo = objectReader("ExportTagNo")
                    .Free = objectReader("Free")
                    .indent = objectReader("indent")
                    If Not IsDBNull(objectReader("comment")) Then
                        .comment = objectReader("comment")
                    End If
                    ' "Desc" is a fallback, used only when "comment" is null or empty.
                    If .comment = "" Then
                        If Not IsDBNull(objectReader("Desc")) Then
                            .comment = objectReader("Desc")
                        End If
                    End If
                    If Not IsDBNull(objectReader("title")) Then
                        .title = objectReader("title")
                    End If
                    If Not IsDBNull(objectReader("Options")) Then
                        .Options = objectReader("Options")
                    End If
                    If Not IsDBNull(objectReader("codename")) Then
                        .codename = objectReader("codename")
                    End If
                    If Not IsDBNull(objectReader("DefaultColumns")) Then
                        .DefaultColumns = objectReader("DefaultColumns")
                    End If
                    If Not IsDBNull(objectReader("ConditionColumns")) Then
                        .ConditionColumns = objectReader("ConditionColumns")
                    End If
                    If Not IsDBNull(objectReader("ConditionValues")) Then
                        .ConditionValues = objectReader("ConditionValues")
                    End If
                    .LinkToTagsTable = Tools.Text.NullToBlank(objectReader("LinkToTagsTable"), "")
                    .LinkToTagsTableModuleFilter = Tools.Text.NullToBlank(objectReader("LinkToTagsTableModuleFilter"), "")

                End With
                ' A duplicate codename makes Add throw; the Catch then ends the load, leaving the
                ' records added before it.
                exportList.Add(objectReader("codename"), rec)
            End While
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Error in opening [XML API Export]. table in DB " & DBConnectionString & vbCrLf & "ErrorMessage: " & Err.Description, "")
            Exit Sub
        Finally
            ' Runs on both the normal path and the Exit Sub in the Catch, so the connection is
            ' always closed once it has been opened.
            DBConnection.Close()
        End Try

    End Sub
    Function loadByCode(codeName As String) As Boolean
        LoadRecsIfNeedBe(False)
        If exportList.ContainsKey(codeName) Then
            currentRec = exportList(codeName)
            loadByCode = True
        Else
            ' Callers that go on reading currentRec after a False result get Nothing.
            currentRec = Nothing
            loadByCode = False
        End If

    End Function
    ''' <summary>
    ''' Each call scans exportList from the start until it meets LastcodeName, then takes the entry
    ''' after it. It returns False when LastcodeName is the last entry or is not found at all.
    ''' </summary>
    Function loadNextCode(LastcodeName As String) As Boolean
        Dim found As Boolean = False
        Dim ret As Boolean = False
        ' An empty LastcodeName makes the very first entry the match.
        If LastcodeName = "" Then found = True

        For Each thisItem In exportList
            If found Then
                currentRec = thisItem.Value
                ret = True
                Exit For
            ElseIf LastcodeName = thisItem.Value.codename Then
                found = True
            End If
        Next
        loadNextCode = ret
    End Function

    Function LastPositionByCodeLoad(codeName As String) As Boolean

    End Function
    Function LastPositionByCodeSave(codeName As String) As Boolean

    End Function
    Function LastPositionByCodeReset(codeName As String) As Boolean

    End Function
End Class

#End Region
