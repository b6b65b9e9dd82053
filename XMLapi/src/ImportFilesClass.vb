Imports System.IO
Imports System.Xml

''' <summary>
''' Imports every XML file in the IN folder (GeneralSetting.XMLFilePath), oldest name first. A file
''' holds records under the root element settings.XMLrecordName; each record goes to the xmlObj
''' entity of its name. A file with an error goes to FailedXML with its errors (StatusClass.
''' EndTransaction); a good one goes to ImportedXML, or is deleted or left as the settings say.
''' </summary>
Public Class zImportFiles

    ''' <summary>
    ''' runManually is the Import button; without it the Inhibit flag file stops the import.
    ''' </summary>
    Public Sub ImportAllFilesInDirectory(runManually As Boolean)
        If Not runManually AndAlso CBool(main.IseGatewayXMLImportInhibited()) Then
            Status.LogAndRecordActivityMessage("Import inhibited by flag file " & SystemSettings.Paths.InhibitDirectory)
            Return
        End If
        Dim folder As String = SystemSettings.GeneralSetting.XMLFilePath
        If Not Directory.Exists(folder) Then
            Status.LogAndRecordErrorMessage("XML path does not exist! " & folder, "")
            Return
        End If
        Dim files() As String = Directory.GetFiles(folder, "*.xml")
        Array.Sort(files, StringComparer.OrdinalIgnoreCase)
        If files.Length = 0 And runManually Then Status.LogAndRecordActivityMessage("No XML files to import in " & folder)
        For Each fileName As String In files
            ImportFile(fileName)
        Next
        SomethingNeedsImporting = False
    End Sub

    ''' <summary>
    ''' Imports the records of one file until the first record with an error. True when every
    ''' record imported.
    ''' </summary>
    Public Function ImportFile(fileName As String) As Boolean
        Status.StartTransaction()
        Status.GetXmlContentsToFile(fileName)
        Status.LogAndRecordActivityMessage("Importing " & Path.GetFileName(fileName))
        LastErrorPosition = "Import file " & Path.GetFileName(fileName)
        LastErrorPosition2 = ""

        Dim companyCode As String = SystemSettings.GeneralSetting.CompanyCode
        Dim companyOpen As Boolean = False
        Dim recordCount As Long = 0
        Dim reader As XmlTextReader = Nothing
        Try
            ' Read from memory so the file is free to be moved or deleted at the end; a file that
            ' is not well-formed fails before any of its records is imported.
            Dim text As String = File.ReadAllText(fileName)
            Dim wellFormed As New XmlDocument : wellFormed.LoadXml(text)
            reader = New XmlTextReader(New StringReader(text))
            reader.MoveToContent()
            If String.Compare(reader.LocalName, settings.XMLrecordName, True) <> 0 Then
                Status.LogAndRecordErrorMessage("The root element is <" & reader.LocalName & ">, not <" & settings.XMLrecordName & ">", "")
            ElseIf Not reader.IsEmptyElement Then
                Do While reader.Read()
                    If reader.NodeType = XmlNodeType.EndElement And reader.Depth = 0 Then Exit Do
                    If reader.NodeType = XmlNodeType.Element And reader.Depth = 1 Then
                        Dim entity As String = reader.LocalName
                        If String.Compare(entity, xmlObj.settingObj.EntityName, True) = 0 Then
                            xmlObj.settingObj.ImportXMLRecord(reader, Status, 0)
                            Dim fileCompany As String = xmlObj.settingObj.GetCompanyCode()
                            If fileCompany <> "" Then companyCode = fileCompany : companyOpen = False
                        Else
                            If Not companyOpen Then
                                If Not OpenCompany(companyCode) Then Exit Do
                                companyOpen = True
                            End If
                            recordCount += 1
                            ImportRecord(entity, reader)
                        End If
                        If Status.ErrorCount > 0 Then Exit Do
                    End If
                Loop
            End If
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Error reading " & Path.GetFileName(fileName) & ": " & ex.Message, "")
        Finally
            If Not IsNothing(reader) Then reader.Close()
        End Try
        If recordCount = 0 And Status.ErrorCount = 0 Then Status.LogAndRecordWarningMessage("No records to import in " & Path.GetFileName(fileName))

        Dim ok As Boolean = Status.ErrorCount = 0
        Status.EndTransaction(fileName)
        If ok Then FileImported(fileName)
        Return ok
    End Function

    ''' <summary>
    ''' Opens the file's company: its own &lt;companyCode&gt;, else the one in the settings.
    ''' </summary>
    Private Function OpenCompany(companyCode As String) As Boolean
        Dim companyName As String = OpenCloseSDKTimer.OpenToolkit(companyCode, SystemSettings.GeneralSetting.UserName, SystemSettings.GeneralSetting.Password)
        If companyName = "" Or companyName.StartsWith("#INVALID") Then
            Status.LogAndRecordErrorMessage("Cannot open company '" & companyCode & "' " & companyName, "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Hands the record the reader stands on to the entity of its name. An unknown record is an
    ''' error, as is one that imports nothing without saying why.
    ''' </summary>
    Private Sub ImportRecord(entity As String, reader As XmlTextReader)
        Dim RecordIsLockedFlg As Integer = 0
        Dim errorsBefore As Long = Status.ErrorCount
        Dim imported As Boolean
        OpenCloseSDKTimer.ToolkitInUse()
        Status.AddingNewRecord = False
        With xmlObj
            If Same(entity, .custObj.EntityName) Then
                imported = .custObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .suppObj.EntityName) Then
                imported = .suppObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .projObj.EntityName) Then
                imported = .projObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .prodObj.EntityName) Then
                imported = .prodObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .transactionObj.EntityName) Then
                imported = .transactionObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .transactionNomObj.EntityName) Then
                imported = .transactionNomObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            ElseIf Same(entity, .transactionAdjObj.EntityName) Then
                imported = .transactionAdjObj.ImportXMLRecord(reader, Status, RecordIsLockedFlg)
            Else
                Status.LogAndRecordErrorMessage("Record <" & entity & "> is not known. Records are " & .settingObj.EntityName & ", " & .custObj.EntityName & ", " & .suppObj.EntityName & ", " &
                    .projObj.EntityName & ", " & .prodObj.EntityName & ", " & .transactionObj.EntityName & ", " & .transactionNomObj.EntityName & " and " & .transactionAdjObj.EntityName, "")
                Return
            End If
        End With
        If Not imported And Status.ErrorCount = errorsBefore Then Status.LogAndRecordErrorMessage(entity & " record was not imported", "")
    End Sub

    Private Function Same(a As String, b As String) As Boolean
        Return String.Compare(a, b, True) = 0
    End Function

    ''' <summary>
    ''' A good file: left in place with LeaveImportedFiles, deleted with DeleteImportedFiles, else
    ''' moved to ImportedXML (replacing a file of the same name there).
    ''' </summary>
    Private Sub FileImported(fileName As String)
        Try
            If SystemSettings.GeneralSetting.LeaveImportedFiles Then Return
            If SystemSettings.GeneralSetting.DeleteImportedFiles Then
                File.Delete(fileName)
            Else
                Dim target As String = Path.Combine(SystemSettings.Paths.ImportedXML, Path.GetFileName(fileName))
                If File.Exists(target) Then File.Delete(target)
                File.Move(fileName, target)
            End If
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Imported file " & fileName & " could not be moved: " & ex.Message, "")
        End Try
    End Sub
End Class
