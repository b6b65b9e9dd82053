' Builds a sample XML template that lists every importable field for the chosen record types,
' writes it to XML_Tags.txt under MainDir and shows the user where it went. getTagsToFile shows
' the options form, picks a builder by Settings.AccountsAppID and passes it the option letters the
' form returns. getTagsToFile50 or getTagsToFile200Online writes the fixed settings block and then
' one element section per letter. Each section's field lines come from getTagsToFileForType, which
' reads field definitions from the tags table of the settings database. getTagsToFileForType calls
' getConversionListDesc for fields whose values come from a named list.
Imports System.Data.OleDb

Public Class XMLtagToFile


    ''' <summary>
    ''' Turns a conversion-list name into the hint text placed after "Values:" in the template.
    ''' Names without an explicit case fall to Case Else: "AnalArea" gets the generic analysis-code
    ''' text, and "Foo" gets the generic text ending "EDIT DESC:Foo". "NOM" and "Nom" are separate
    ''' entries with different texts, so the stored casing decides which one appears.
    ''' </summary>
    Function getConversionListDesc(ByVal name As String) As String
        Dim ConversionListDesc As String

        Select Case name
            Case "CustomerSalutation" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "CountryCode" : ConversionListDesc = "GB,US,IE,FR,...ISO 3166-1 alpha-2"
            Case "Cur" : ConversionListDesc = "GBP,USD... ISO 4217 "
            Case "Tax" : ConversionListDesc = "List as defined in Sage 200.  0=0% Exempt,1=Standard Rate,2=Zero Rated,4=EC Zero SL,5=EC Service SL,6=EC Service PL,7=EC Zero PL,8=EC Std  PL etc."
            Case "NOM" : ConversionListDesc = "List as defined in Sage 200.  With ir without CC/DEP  31100/SAL/ADM"
            Case "CC" : ConversionListDesc = "List as defined in Sage 200.  SAL,ADM,etc."
            Case "DEP" : ConversionListDesc = "List as defined in Sage 200.  SAL,ADM,etc."
            Case "AnalCust_01" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "Bureau" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "CreditPositions" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "FinanceCharges" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "PriceBands" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "DiscountGroups" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."
            Case "OrderValueDiscounts" : ConversionListDesc = "List as defined in Sage 200.  Mr,Miss,Mrs etc."

            Case "CustHead" : ConversionListDesc = "Customer Account code"
            Case "WOCategory" : ConversionListDesc = "List as defined in Sage 200. For stock write offs, it defines the nominal to post write offs to."

            Case "ProdCodeNoDesc" : ConversionListDesc = "List as defined in Sage 200.  Stock code"
            Case "Loc" : ConversionListDesc = "List as defined in Sage 200.  Stock Location/Wharehouse"
            Case "AdjTLLoc" : ConversionListDesc = "List as defined in Sage 200.  Stock Location/Wharehouse"
            Case "AdjTLContraLoc" : ConversionListDesc = "List as defined in Sage 200.  Stock Location/Wharehouse"

            Case "AdjTLBIN" : ConversionListDesc = "List as defined in Sage 200.  Stock Bin within Location/Wharehouse"
            Case "AdjTLContraBIN" : ConversionListDesc = "List as defined in Sage 200.  Stock Bin within Location/Wharehouse"

            Case "THADJAccCode" : ConversionListDesc = "CustomerList defined in Sage 200.  "

            Case "TranTLBatSerial" : ConversionListDesc = "List as defined in Sage 200.  Stock Serial or Batch codes"

            Case "THAccCode" ' dealt with earlier

            Case "ProjectCode" : ConversionListDesc = "List as defined in Sage 200.  Identifies a Project"
            Case "ProjectCostCode" : ConversionListDesc = "List as defined in Sage 200.  Identifies a Project Cost item to analyse"
            Case "PROJECTPHASE", "PROJECTADJPHASECODE" : ConversionListDesc = "List as defined in Sage 200.  Identifies a Specific Project Cost item to analyse wihtin a project phase"

            Case "PaymentMethod" : ConversionListDesc = "List as defined in Sage 200.  Switch, MasterCard etc."
            Case "AdjTLBatSerial" : ConversionListDesc = "List as defined in Sage 200.  Switch, MasterCard etc."
            Case "SimplyPostcode" : ConversionListDesc = "No List"

            Case "Nom" : ConversionListDesc = "List of nominals and optionally Cost Centres and departments defined in Sage 200. 31302/COS/DPT"

            ' The "Anal" prefix test runs only when no explicit case matched. Listed names such as
            ' "AnalCust_01" keep their own text.
            Case Else
                If name.StartsWith("Anal") Then
                    ConversionListDesc = "Analysis Code User Defined List as defined in Sage 200."
                Else
                    ConversionListDesc = "List as defined in Sage 200.  EDIT DESC:" & name
                End If

        End Select


        Return ConversionListDesc
    End Function


    ''' <summary>
    ''' Builds the whole template for the 50 accounts type. options is a string of letters, and each
    ''' Contains test is independent. Sections therefore always appear in the order C, S, T, N, A,
    ''' whatever order the letters come in; "AT" still gives TransactionHeader before AdjHeader. An
    ''' empty options string yields only the declaration, the settings block and the root element.
    ''' </summary>
    Function getTagsToFile50(ByVal IncludeComment As Boolean, ByVal options As String) As String
        Dim tags As String
        ' Chr(34) is a double quote, so the first line reads <?xml version="1.0" ?>.
        tags = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " ?>" & vbCrLf
        tags = tags & "<sage50Data>" & vbCrLf & vbCrLf
        tags = tags & "   <settings> " & vbCrLf
        tags = tags & "      <companyCode>DEMO03</companyCode>" & vbCrLf
        tags = tags & "      <mappings>" & vbCrLf
        ' These two lines are plain text inside the mappings element, not XML comments. They
        ' appear in the template exactly as written.
        tags = tags & "           mappingReset // Clear all settings 50_XML_API_mappings.xml" & vbCrLf
        tags = tags & "           // This Is ClearAllValuesReadFromXML Optional usually Set In 50_XML_API_mappings.xml but good For testing " & vbCrLf
        tags = tags & "      </mappings>" & vbCrLf
        tags = tags & "   </settings>" & vbCrLf & vbCrLf & vbCrLf
        tags = tags & " <!-- Simply delete those fields you need to use.  You simply need to the same specify data you would normally enter into sage.  WelneNex XML API should fill in all associated values using the same rules as sage -->" & vbCrLf & vbCrLf & vbCrLf
        If options.Contains("C") Then
            tags = tags & "   <Customer>   <!-- Customer section see:http://www.vendor.example/XML-API/XML-API-for-Sage-50/Customer-Account  -->" & vbCrLf
            ' The "CU" and "SU" prefixes match neither "TH" nor "TL" in getTagsToFileForType. All
            ' XML fields of the type are therefore listed, header and line alike.
            tags = tags & getTagsToFileForType("Sage50cust", "      ", "CU", IncludeComment)
            tags = tags & "   </Customer>" & vbCrLf & vbCrLf
        End If
        If options.Contains("S") Then
            tags = tags & "   <Supplier>   <!-- Customer section see:http://www.vendor.example/XML-API/XML-API-for-Sage-50/Supplier-Account  -->" & vbCrLf
            tags = tags & getTagsToFileForType("Sage50supp", "      ", "SU", IncludeComment)
            tags = tags & "   </Supplier>" & vbCrLf & vbCrLf
        End If
        If options.Contains("T") Then
            tags = tags & "   <TransactionHeader>   <!-- Transaction section see:http://www.vendor.example/XML-API/XML-API-for-Sage-50/Transaction  -->" & vbCrLf
            ' The same TypeCode is queried twice. "TH" returns its header rows, indented six
            ' spaces; "TL" returns its line rows, indented nine spaces so they sit inside the
            ' nested line element.
            tags = tags & getTagsToFileForType("Sage50Trans", "      ", "TH", IncludeComment) & vbCrLf & vbCrLf
            tags = tags & "      <TransactionLine>" & vbCrLf
            tags = tags & getTagsToFileForType("Sage50Trans", "         ", "TL", IncludeComment)
            tags = tags & "      </TransactionLine>" & vbCrLf & vbCrLf
            tags = tags & "   </TransactionHeader>" & vbCrLf & vbCrLf
        End If
        If options.Contains("N") Then
            tags = tags & "   <NomHeader>   <!-- Nominal Journal section see:http://www.vendor.example/XML-API/XML-API-for-Sage-50/Nominal-Journal  -->" & vbCrLf
            ' Nominal journals use their own TypeCode but the same header/line split as
            ' transactions.
            tags = tags & getTagsToFileForType("Sage50TransNom", "      ", "TH", IncludeComment) & vbCrLf & vbCrLf
            tags = tags & "      <NomLine>   <!-- You would have a minimum of two lines and they must balance to zero -->" & vbCrLf
            tags = tags & getTagsToFileForType("Sage50TransNom", "         ", "TL", IncludeComment)
            tags = tags & "      </NomLine>" & vbCrLf & vbCrLf
            tags = tags & "   </NomHeader>" & vbCrLf & vbCrLf
        End If
        If options.Contains("A") Then
            tags = tags & "   <AdjHeader>   <!-- Stock Adjustment section see:http://www.vendor.example/Sage-50-API-Stock-Adjustments  -->" & vbCrLf
            tags = tags & getTagsToFileForType("Sage50TransAdj", "      ", "TH", IncludeComment) & vbCrLf & vbCrLf
            tags = tags & "      <AdjLine>" & vbCrLf
            tags = tags & getTagsToFileForType("Sage50TransAdj", "         ", "TL", IncludeComment)
            tags = tags & "      </AdjLine>" & vbCrLf & vbCrLf
            tags = tags & "   </AdjHeader>" & vbCrLf & vbCrLf
        End If
        tags = tags & "</sage50Data>" & vbCrLf
        getTagsToFile50 = tags
    End Function

    ''' <summary>
    ''' Same layout as getTagsToFile50 under a different root element. Only the letters T and A are
    ''' acted on, and any other letter in options is ignored.
    ''' </summary>
    Function getTagsToFile200Online(ByVal IncludeComment As Boolean, ByVal options As String) As String
        Dim tags As String

        tags = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " ?>" & vbCrLf
        tags = tags & "<sage200OnlineData>" & vbCrLf & vbCrLf
        tags = tags & "   <settings> " & vbCrLf
        tags = tags & "      <companyCode>DEMO03</companyCode>" & vbCrLf
        tags = tags & "      <mappings>" & vbCrLf
        tags = tags & "           mappingReset // Clear all settings 50_XML_API_mappings.xml" & vbCrLf
        tags = tags & "           // This Is ClearAllValuesReadFromXML Optional usually Set In 50_XML_API_mappings.xml but good For testing " & vbCrLf
        tags = tags & "      </mappings>" & vbCrLf
        tags = tags & "   </settings>" & vbCrLf & vbCrLf & vbCrLf
        tags = tags & " <!-- Simply delete those fields you need to use.  You simply need to the same specify data you would normally enter into sage.  WelneNex XML API should fill in all associated values using the same rules as sage -->" & vbCrLf & vbCrLf & vbCrLf

        If options.Contains("T") Then
            tags = tags & "   <TransactionHeader>   <!-- Transaction section see:http://www.vendor.example/Sage-200-API-Transactions  -->" & vbCrLf
            tags = tags & getTagsToFileForType("Sage200Trans", "      ", "TH", IncludeComment) & vbCrLf & vbCrLf
            tags = tags & "      <TransactionLine>" & vbCrLf
            tags = tags & getTagsToFileForType("Sage200Trans", "         ", "TL", IncludeComment)
            tags = tags & "      </TransactionLine>" & vbCrLf & vbCrLf
            tags = tags & "   </TransactionHeader>" & vbCrLf & vbCrLf
        End If

        If options.Contains("A") Then
            tags = tags & "   <AdjHeader>   <!-- Stock Adjustment section see:http://www.vendor.example/Sage-200-API-Stock-Adjustments  -->" & vbCrLf
            tags = tags & getTagsToFileForType("Sage200TransAdj", "      ", "TH", IncludeComment) & vbCrLf & vbCrLf
            tags = tags & "      <AdjLine>" & vbCrLf
            tags = tags & getTagsToFileForType("Sage200TransAdj", "         ", "TL", IncludeComment)
            tags = tags & "      </AdjLine>" & vbCrLf & vbCrLf
            tags = tags & "   </AdjHeader>" & vbCrLf & vbCrLf
        End If
        tags = tags & "</sage200OnlineData>" & vbCrLf
        getTagsToFile200Online = tags
    End Function

    ''' <summary>
    ''' Entry point. IncludeComment is fixed to True here, so the type and value comments are always
    ''' written. The letters offered on the form depend on the accounts type.
    ''' </summary>
    Sub getTagsToFile()

        Dim IncludeComment As Boolean
        IncludeComment = True
        Dim exportTagForm As New frmExportTags

        Select Case Settings.AccountsAppID
            Case "200STD", "200EXT"
                exportTagForm.showOptions("TNA")
            Case "50"
                exportTagForm.showOptions("CSTN")
        End Select


        exportTagForm.ShowDialog()
        ' An empty ret skips all output. For an AccountsAppID matched by neither case, tags stays
        ' "".
        If exportTagForm.ret <> "" Then
            Dim tags As String
            tags = ""


            Select Case Settings.AccountsAppID
                Case "200STD", "200EXT"
                    tags = getTagsToFile200Online(IncludeComment, exportTagForm.ret)
                Case "50"
                    tags = getTagsToFile50(IncludeComment, exportTagForm.ret)
            End Select


            ' The file is written first, then its path goes to Tools.file.ExecuteProcess, and the
            ' message box confirms the same path.
            Tools.file.WriteTextToFile(MainDir & "\XML_Tags.txt", tags, -1, -1)
            Tools.file.ExecuteProcess(MainDir & "\XML_Tags.txt", 0, 0)
            MsgBox("XML Tags written to " & MainDir & "\XML_Tags.txt", MsgBoxStyle.Information, ApplicationName)
        End If

    End Sub

    ''' <summary>
    ''' Returns the field lines for one record type, in DisplayOrder. FieldsPreFix picks header
    ''' rows, line rows or all rows. If the connection or the read fails, the error is logged and
    ''' the function exits before assigning a result, so it returns Nothing; callers join it with
    ''' &amp;, which treats Nothing as an empty string.
    ''' </summary>
    Function getTagsToFileForType(ByVal TypeCode As String, ByVal indent As String, ByVal FieldsPreFix As String, ByVal IncludeComment As Boolean) As String
        Dim myConnection As New OleDb.OleDbConnection(DBConnectionString)
        Dim sql As String
        Dim tags As String = ""
        Dim myCommand As OleDbCommand


        Try
            myConnection.Open()
        Catch ex As Exception
            Dim errorMessage As String = "Error in opening settings DB " & DBConnectionString & vbCrLf & "ErrorMessage: " & Err.Description
            Status.LogAndRecordErrorMessage(errorMessage, "")
            Exit Function
        End Try

        sql = ""
        tags = ""
        Select Case FieldsPreFix
            Case "TH"
                ' HeaderTab=-1 selects header fields and HeaderTab=0 selects line fields. Only
                ' rows flagged XML=true are ever listed.
                sql = "Select tags.* FROM (tags) WHERE TypeCode=? and XML=true and HeaderTab=-1 order by DisplayOrder;"
            Case "TL"
                sql = "Select tags.* FROM (tags) WHERE TypeCode=? and XML=true and HeaderTab=0 order by DisplayOrder;"
            Case Else
                ' Can get a line in without a header with no XMLName
                sql = "Select tags.* FROM (tags) WHERE TypeCode=? and XML=true  order by DisplayOrder;"
        End Select
        myCommand = New OleDbCommand(sql, myConnection)
        ' OleDb binds ? placeholders by position, so the parameter name is not matched against the
        ' SQL. Only the order in which parameters are added matters.
        myCommand.Parameters.AddWithValue("@TypeCode", TypeCode)


        Dim dbXMLreader As OleDbDataReader = myCommand.ExecuteReader()
        Try
            While dbXMLreader.Read()
                ' The comment text comes from XMLNote when it is non-blank, and otherwise from
                ' Description_. NullToBlank keeps database nulls from reaching the string code.
                Dim XMLnoteSet As String = Tools.Text.NullToBlank(dbXMLreader.Item("XMLNote"), "")
                Dim XMLnote As String = ""
                If XMLnoteSet <> "" Then
                    XMLnote = dbXMLreader.Item("XMLNote")
                Else
                    XMLnote = Tools.Text.NullToBlank(dbXMLreader.Item("Description_"), "")
                End If
                '            TypeCode, PostransName, Description_, XMLName, XMLTypeCode, DataTypeID,_
                '            TransactionTable, XMLNote,XMLConversionList,ConversionList_
                If dbXMLreader.Item("DataTypeID") = 1 Then
                    ' Rows whose DataTypeID is 1 produce no element. They become a blank line plus
                    ' a banner comment that separates groups of fields, with the note added only
                    ' when one exists.
                    If XMLnote <> "" Then
                        tags = tags & vbCrLf & indent & "<!-- ===== " & Trim(dbXMLreader.Item("PostransName")) & " - " & XMLnote & " ==== -->" & vbCrLf
                    Else
                        tags = tags & vbCrLf & indent & "<!-- ===== " & Trim(dbXMLreader.Item("PostransName")) & " ==== -->" & vbCrLf
                    End If
                Else
                    ' Each field is emitted as an empty open/close pair named by the trimmed
                    ' PostransName. The line is ended either by the type comment below, which
                    ' finishes with vbCrLf, or by the bare vbCrLf when comments are off.
                    tags = tags & indent & "<" & Trim(dbXMLreader.Item("PostransName")) & "></" & Trim(dbXMLreader.Item("PostransName")) & ">"
                    If IncludeComment Then
                        Dim typeComment As String = "   <!-- "
                        ' Maps DataTypeID to a type label. An ID not listed leaves the label
                        ' empty, giving "<!--  - note -->". Example: ID 6 with TextLen 30 gives "
                        ' <!-- Text 30 - note -->" on the element's line.
                        Select Case dbXMLreader.Item("DataTypeID")
                            Case 2, 10
                                typeComment = typeComment & "Date"
                            Case 3
                                typeComment = typeComment & "Double"
                            Case 4, 9, 11
                                typeComment = typeComment & "Boolean"
                            Case 5
                                typeComment = typeComment & "Integer"
                            Case 6
                                typeComment = typeComment + "Text " & dbXMLreader.Item("TextLen")
                            Case 7
                                typeComment = typeComment & "Currency"
                            Case 8
                                typeComment = typeComment & "Memo"
                        End Select

                        tags = tags & typeComment & " - " & XMLnote & " -->" & vbCrLf

                        Dim ConversionList_ As String = Tools.Text.NullToBlank(dbXMLreader.Item("ConversionList_"), "")
                        Dim XMLConversionList As String = Tools.Text.NullToBlank(dbXMLreader.Item("XMLConversionList"), "")
                        ' XMLConversionList overrides any assignment to ConversionList_
                        If XMLConversionList <> "" Then
                            ConversionList_ = XMLConversionList
                        End If
                        ' ConID_ decides how allowed values are shown, and a null ConID_ reads as
                        ' 0, which adds no Values line. IDs 2 and 6 print the list text itself.
                        ' IDs 1 and 3 treat the text as a list name and print its description: a
                        ' list of "Cur" gives "<!-- Values:GBP,USD... ISO 4217 -->".
                        Select Case Tools.Text.NullToZero(dbXMLreader.Item("ConID_"), 0)
                            Case 2, 6
                                Dim vallist As String = Tools.Text.ExtractCode(ConversionList_, True, ",")
                                tags = tags & indent & "       <!-- Values:" & ConversionList_ & "-->" & vbCrLf
                            Case 1, 3
                                Dim Desc As String = Tools.Text.ExtractCode(ConversionList_, True, ",")
                                tags = tags & indent & "       <!-- Values:" & getConversionListDesc(ConversionList_) & "-->" & vbCrLf
                        End Select

                    Else
                        tags = tags & vbCrLf
                    End If
                End If

            End While

        Catch ex As Exception
            ' A read failure logs and returns Nothing, discarding any lines already built for this
            ' type.
            Dim errorMessage As String = "Error In opening XMLSettings table In DB " & DBConnectionString & vbCrLf & "ErrorMessage: " & Err.Description
            Status.LogAndRecordErrorMessage(errorMessage, "")
            Exit Function
        End Try

        ' Assigning to the function name returns the accumulated lines. The text ends with vbCrLf
        ' whenever the last row added one.
        getTagsToFileForType = tags

    End Function
End Class
