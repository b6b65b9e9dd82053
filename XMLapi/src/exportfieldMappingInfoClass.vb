''' <summary>
''' Loads field-mapping rows for one type code from an Access settings database into a dictionary
''' keyed by the upper-cased PostransName, then answers lookups against it.
''' ReadInSettingsFromAccessDB must run first: it empties the dictionary and stores the type code
''' that later error messages quote. getSQLNameFromWelneNexName returns only the mapped SQL name,
''' while getMappingByWelneNexName points currentRecord at the whole entry for the caller to read. A
''' missing name is logged and gives "" or False. The nested class holds one row's settings.
''' </summary>
Public Class exportfieldMappingInfoClass
    ''' <summary>
    ''' Keys are upper-cased both when loaded and when looked up, so lookups ignore case. A second
    ''' row with the same upper-cased name makes Add throw, which the loader's Catch turns into a
    ''' False result.
    ''' </summary>
    Public exportFieldMappingInfo As New Dictionary(Of String, exportFieldMappingInfoClass) 'key is postransname
    ''' <summary>
    ''' Only getMappingByWelneNexName sets this, and a failed lookup leaves it unchanged, so it can
    ''' still hold the previous match.
    ''' </summary>
    Public currentRecord As exportFieldMappingInfoClass

    Public Class exportFieldMappingInfoClass
        ''' <summary>
        ''' The loader never sets InOut, Export or the two ExportOutstanding flags, so they keep
        ''' these defaults after loading. ConversionListName stays "" unless ConID is 1 or 3.
        ''' </summary>
        Public TagID As Long = -1
        Public PostransName As String = ""
        Public DefaultValue As String = ""
        Public XMLAtribute As String = ""
        Public SQLName As String = ""
        Public InOut As String = "" 'in or out of the XML_ table, hence just what we fill & send to Sage200.
        Public DataTypeID As Long = -1
        Public TextLen As Long = 0
        Public Description As String = ""
        Public ConversionList As String = ""
        Public ConversionListName As String = ""
        Public ConID As Long = -1
        Public STOPcode As Boolean = False
        Public ProcessManuallyImport As Boolean = False
        Public SQLPrimaryKey As Boolean = False
        Public Export As Boolean = False
        Public ExportOutstandingInvoices As Boolean = False
        Public ExportOutstandingOrders As Boolean = False

    End Class
    ''' <summary>
    ''' Used as the query's TypeCode parameter and in lookup error messages.
    ''' </summary>
    Private TypeCode As String = ""
    ''' <summary>
    ''' Joins the items with bare commas, for example {"A","B","C"} gives "A,B,C". An empty array
    ''' gives "".
    ''' </summary>
    Function writeColumns(arr As String()) As String
        Dim first As Boolean = True
        writeColumns = ""
        For Each line As String In arr
            If first Then
                writeColumns = line
                first = False
            Else
                writeColumns += "," + line
            End If
        Next
    End Function

    Function getSQLNameFromWelneNexName(PostransName As String) As String
        Dim a = export.fieldMappingInfo
        ' Upper-cased to match the keys stored by ReadInSettingsFromAccessDB.
        PostransName = UCase(PostransName)
        If Not exportFieldMappingInfo.ContainsKey(PostransName) Then
            Status.LogAndRecordErrorMessage("Export:getSQLNameFromWelneNexName cannot find PostransName in schema " + TypeCode + "." + PostransName, "")
            Return ""
        Else
            Return exportFieldMappingInfo(PostransName).SQLName
        End If
    End Function
    Function getMappingByWelneNexName(PostransName As String) As Boolean
        Dim a = export.fieldMappingInfo
        PostransName = UCase(PostransName)
        If Not exportFieldMappingInfo.ContainsKey(PostransName) Then
            Status.LogAndRecordErrorMessage("Export:getSQLNameFromWelneNexName cannot find PostransName in schema " + TypeCode + "." + PostransName, "")
            Return False
        Else
            currentRecord = exportFieldMappingInfo(PostransName)
            Return True
        End If
    End Function

#Region "read in DB"
    ''' <summary>
    ''' Returns True only after every row has been read. Each Exit Function path leaves the default
    ''' False. A non-blank FieldsPreFix takes precedence over XMLExportTagNo when choosing the
    ''' query.
    ''' </summary>
    Function ReadInSettingsFromAccessDB(DBConnectionString As String, TypeCode_ As String, Optional XMLExportTagNo As Long = -1, Optional FieldsPreFix As String = "", Optional ModuleFilter As String = "", Optional ignoreHeadings As Boolean = False) As Boolean
        exportFieldMappingInfo.Clear()
        TypeCode = TypeCode_

        Dim myconnection As New System.Data.OleDb.OleDbConnection(DBConnectionString)
        Try
            myconnection.Open()
        Catch ex As Exception
            Dim ErrorMessage = "Error in opening settings DB " + DBConnectionString + vbNewLine + "ErrorMessage: " + Err.Description
            Status.LogAndRecordErrorMessage(ErrorMessage, "")
            Exit Function
        End Try


        Dim mySQL As String = ""

        'get all items from Tags sorted by DisplayOrder

        If FieldsPreFix <> "" Then
            ' Prefix mode also drops rows whose DataTypeID is 1 or less. The LIKE pattern is the
            ' prefix plus "%", so "INV" matches every name starting with INV.
            mySQL = "SELECT tags.* FROM (tags) WHERE TypeCode=? and DataTypeID>1 " & " and PostransName like ? order by DisplayOrder;"

        Else
            If XMLExportTagNo = -1 Then
                mySQL = "SELECT tags.* FROM (tags) WHERE TypeCode=? " & " order by DisplayOrder;"
            Else
                ' The tag number becomes part of the column name, for example 2 selects rows where
                ' XMLExport2 is non-zero.
                mySQL = "SELECT tags.* FROM (tags) WHERE TypeCode=? and XMLExport" & XMLExportTagNo & "<>0  " & " order by DisplayOrder;"
            End If

        End If

        Dim mycommand As New System.Data.OleDb.OleDbCommand(mySQL, myconnection)
        ' OleDb parameters are positional, so TypeCode must be added before the PostransName
        ' pattern to match the order of the ? marks.
        mycommand.Parameters.AddWithValue("@TypeCode", TypeCode)
        If FieldsPreFix <> "" Then mycommand.Parameters.AddWithValue("@PostransName", FieldsPreFix & "%")
        ' The query runs outside the Try blocks, so a failure here throws to the caller instead of
        ' being logged.
        Dim myAccessRs = mycommand.ExecuteReader

        ' check that the XMLsettings table exists: 
        Try


            Dim ConversionListName As String
            While myAccessRs.Read 'hold on to exptag
                Dim loadInIn As Boolean = True
                ' With ignoreHeadings set, rows whose DataTypeID is 1 are skipped entirely.
                If ignoreHeadings And myAccessRs("DataTypeID") = 1 Then loadInIn = False
                If loadInIn Then

                    Dim exptag As New exportFieldMappingInfoClass
                    ' Trimmed before use, so surrounding spaces in the table do not affect the key
                    ' or XMLAtribute.
                    Dim PostransName As String = Trim(myAccessRs("PostransName"))
                    With exptag
                        .TagID = myAccessRs("TagID")
                        Dim ConversionListValue As String = Tools.Text.NullToBlank(myAccessRs("ConversionList_"), "")
                        Dim XMLConversionList As String = Tools.Text.NullToBlank(myAccessRs("XMLConversionList"), "")
                        .ConversionList = ConversionListValue        'export & import share this
                        ' A non-blank XMLConversionList replaces the shared ConversionList_ value
                        ' for this mapping.
                        If XMLConversionList <> "" Then .ConversionList = XMLConversionList
                        ' A null ConID_ becomes 0, which matches no Case below.
                        .ConID = Tools.Text.NullToZero(myAccessRs("ConID_"), 0)
                        .DataTypeID = myAccessRs("DataTypeID")
                        .PostransName = PostransName
                        .XMLAtribute = PostransName
                        .TextLen = myAccessRs("TextLen")
                        .Description = Tools.Text.NullToBlank(myAccessRs("Description_"), "")
                        .SQLName = Tools.Text.NullToBlank(myAccessRs("SQLName_"), "")
                        .STOPcode = Tools.Text.NullToBlank(myAccessRs("STOP"), "")
                        .ProcessManuallyImport = myAccessRs("ProcessManuallyImport")
                        .SQLPrimaryKey = myAccessRs("Eof")
                        .DefaultValue = Tools.Text.NullToBlank(myAccessRs("DefaultValue_"), "")

                        Select Case Tools.Text.NullToZero(myAccessRs("ConID_"), 0)
                            Case 1, 3
                                ConversionListName = Tools.Text.ExtractCode(ConversionListValue, True, ",")

                                ' Only ConID 1 or 3 sets a list name. ExtractCode takes the number
                                ' and its comma off ConversionList_ ("1,TaxCode"), so the name is
                                ' "List" plus the list's name ("ListTaxCode"). Other ConID values
                                ' leave it blank.
                                .ConversionListName = "List" & ConversionListValue
                            Case 2
                        End Select
                    End With

                    ' Stored under the upper-cased name, while PostransName itself keeps its
                    ' original case.
                    exportFieldMappingInfo.Add(UCase(PostransName), exptag)


                End If


            End While
        Catch ex As Exception
            Dim ErrorMessage = "Error in opening XMLSettings table in DB " + DBConnectionString + vbNewLine + "ErrorMessage: " + Err.Description
            Status.LogAndRecordErrorMessage(ErrorMessage, "")
            Exit Function
        End Try
        ' The connection is closed only on this success path.
        myconnection.Close()
        ReadInSettingsFromAccessDB = True

    End Function
#End Region
End Class
