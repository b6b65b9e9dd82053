Public Class MappingsClass
    Public welneNexList As New Dictionary(Of String, conversionListClass) '9 a Mappings file derived list of fields to map from the POSTRANS file
    ''' <summary>
    ''' Keys are the first two characters of the mapping name plus the upper-cased new name; values
    ''' are the mapping name.
    ''' </summary>
    Public welneNexXMLnameConversionList As New Dictionary(Of String, String) 'List used to map onto a converted name- used generally for transaction Types- so DST_SSINV to DC
    Public conversionsList As New Dictionary(Of String, conversionListClass) '9 List including some defaults and conversion lists- keyed on the entity field name
    ''' <summary>
    ''' Keys used are "Cur" and "CountryCode".
    ''' </summary>
    Public conversionsLISTList As New Dictionary(Of String, conversionListClass) '9 a list of the actual Conversion Lists key'd on name
    '------------------------------
    Dim filename As String = ""
    Public customerAccountMapping As New mappingCounterClass
    ''' <summary>
    ''' Counts only lines accepted as rules; reset for each text and used in error messages.
    ''' </summary>
    Dim lineCount As Long = 0
    Public switches As New Dictionary(Of String, Boolean)
    '--------------------------------
    '* Reset variables to prepare for processing a new file
    '*
    Public Sub mappingReset()
        welneNexList.Clear()
        welneNexXMLnameConversionList.Clear()
        conversionsList.Clear()
        conversionsLISTList.Clear()
        switches.Clear()

        customerAccountMapping.prefix = ""
        customerAccountMapping.accountFieldName = ""
    End Sub

    '*
    '* Records the filename where the mappings are held and that will later need to be processed
    '*
    Public Sub setFilename(FileNameToSync As String)
        filename = FileNameToSync
    End Sub

    '*
    '* Takes a text variable that holds the mapping list (which can be overriden from the settings by the user)
    '* and processes it to load the mappings into memory
    '*
    Public Sub processOverideMappingsListFromXML(overideConversions)
        ' The text is applied on top of rules already loaded; earlier rules go only if it contains
        ' mappingReset.
        processConversionListTxt(overideConversions)
    End Sub

    '*
    '* Processes a mapping file loading the main text out of the xml mappings
    '*
    Public Sub processConversionList()

        '9 filename is set by the setFilename routine earlier
        Dim txt As String = ""
        ' FileSystem.Reset closes files left open by the VB FileOpen functions before the mappings
        ' file is read.
        FileSystem.Reset() ' close all files that may be left open
        '9 set the filename and processes the file in the HTML MAPPINGS1 tag which contains all the conversion details
        Try
            Call Tools.file.ReadFileToText(filename, txt)
        Catch ex As Exception
            ' On a failed read txt stays empty, so no rules are loaded and existing ones are kept.
            Status.LogAndRecordErrorMessage("Could not find conversion file " & filename)
        End Try
        ' Only the text inside the mappings1 tag is processed.
        Dim overideConversions As String = Trim(Tools.tags.HTMLGetSectionFromTag("mappings1", txt))
        processConversionListTxt(overideConversions)
    End Sub

    '*
    '* process the text formed from the Mapping XML or the User Overriden XML in settings
    '*
    Private Sub processConversionListTxt(txt As String)

        Try

            ' The appended comma becomes a trailing "¬" after encoding, giving an empty last entry
            ' that processFunctionsAndWords ignores.
            Dim line As String = Tools.text.ExtractCode(txt, True, Chr(10)) & ","
            ' A single leading blank line, or one holding only CR, is skipped here.
            If Len(line) < 3 Then line = Tools.text.ExtractCode(txt, True, Chr(10)) & ","
            '9 strip the next line/CR
            line = line.Replace(Chr(10), "")
            line = line.Replace(Chr(13), "")
            lineCount = 0
            ' The loop ends only when both the current line and the remaining text are under five
            ' characters, so blank lines inside the mappings do not stop reading.
            Do While Not (line.Length < 5 And txt.Length < 5)
                Dim lineEncoded As String = EncodeChars(line)
                '9 split
                Dim lineEntries() As String = Tools.text.ExtractTextToArray(lineEncoded, "¬", True)
                If lineEntries.Length > 0 Then
                    ' Entries whose name part is five characters or fewer are skipped silently and
                    ' not counted in lineCount.
                    If Len(lineEntries(0)) > 5 Then
                        Dim recCreated As conversionListClass '9 Conversion details record
                        lineCount += 1
                        '  'This is where the decision codes are evaluated one for one
                        Dim postransname As String = "" ' leave this as an empty string- otherwise the 2nd parameter get ignored
                        Dim optionalNewName As String = "" ' leave this as an empty string- otherwise the 2nd parameter get ignored
                        Dim parameterValue As String = "" ' leave this as an empty string- otherwise the 2nd parameter get ignored
                        Call parseCommandAndParams(lineEntries(0), postransname, optionalNewName, parameterValue)
                        If postransname.StartsWith("//") Then GoTo NextLine '9 Commented out so skip on to next line
                        ' * hmm now need to use a series of select case statements to do the transaltion - long winded but will make the transaltion happen!
                        postransname = UCase(postransname)
                        Select Case postransname
                            Case "MAPPINGRESET"
                                ' Everything loaded earlier from the same text is discarded;
                                ' entity names already set are kept.
                                mappingReset()
                            Case "MAPPINGCUSTOMERCODECOUNTER"
                                '9 cant assume count command will be first - so still parse using the line from the stripped comma list
                                Dim params As String = Tools.text.ExtractCodeInside(lineEncoded, Chr(210), Chr(217))
                                Dim counterList As String() = Tools.text.ExtractTextToArray(params, ",")
                                If counterList.Length = 2 Then
                                    customerAccountMapping.prefix = Tools.text.extractFromFrontAndBack(counterList(0), Chr(34))
                                    customerAccountMapping.accountFieldName = Tools.text.extractFromFrontAndBack(counterList(1), Chr(34))
                                Else
                                    logMappingError(line, "mappingCustomerCodeCounter should have 2 parameters")
                                End If
                            Case "ENTITYCUSTOMER"
                                ' The text after "=" becomes the entity name; without "=", the
                                ' name is set to empty.
                                Globals.xmlObj.custObj.EntityName = optionalNewName
                            Case "ENTITYTRANSACTIONHEADER"
                                '9 accepts the incoming entity in XERO or Sage Line 50 or 500 - will also accept X500 or not for complete flexibility
                                Globals.xmlObj.transactionObj.EntityName = optionalNewName
                            Case "ENTITYTRANSACTIONLINE"
                                '* note this value not currently used transaction lines are nolonger needed
                                Globals.xmlObj.transactionLinesObj.entityName = optionalNewName
                            ' These lists are stored under "CountryCode" and "Cur", the keys
                            ' applyConversionIfNeedBe looks up by ConversionListName.
                            Case "LISTCURRENCYCODE", "LISTCOUNTRYCODE"  '9 these map almost directly to the conversion details so there is now duplicate code below
                                Dim recCurrency As conversionListClass
                                Dim listKey As String = If(postransname = "LISTCOUNTRYCODE", "CountryCode", "Cur")
                                'CONVERSION LIST
                                If conversionsLISTList.ContainsKey(listKey) Then
                                    recCurrency = conversionsLISTList(listKey)
                                Else
                                    recCurrency = New conversionListClass
                                    conversionsLISTList.Add(listKey, recCurrency)
                                End If
                                'CONVERSION LIST
                                Call processFunctionsAndWords(recCurrency, lineEntries, line, 1)

                            Case Else ' assume starts with SW_ 
                                If postransname.StartsWith("SW_") Then
                                    ' The switch is keyed on the text after "SW_", already
                                    ' upper-cased, which getSwitchValue matches by upper-casing its
                                    ' argument.
                                    Dim switchName As String = postransname.Substring(3)
                                    ' Removing first lets a later SW_ line override an earlier one
                                    ' instead of Add throwing on a duplicate key.
                                    If switches.ContainsKey(switchName) Then switches.Remove(switchName)
                                    ' Only a new name starting with "1" turns a switch on;
                                    ' anything else, including a missing "=", stores False.
                                    If optionalNewName.StartsWith("1") Then
                                        switches.Add(switchName, True)
                                    Else
                                        switches.Add(switchName, False)
                                    End If
                                Else
                                    '* this bit checks the item is a valid mapping and if it is then processes them list as required
                                    '*************************************************************************************
                                    If xmlObj.doesMappingExist(postransname) Then

                                        If Not optionalNewName = "" Then
                                            ' The alias key is the first two characters of the
                                            ' mapping name plus the upper-cased new name, e.g.
                                            ' "ABCDEF=xy" is stored as "ABXY" pointing back to
                                            ' "ABCDEF".
                                            Dim newMapName As String = postransname.Substring(0, 2) & UCase(optionalNewName)
                                            ' Removing first makes the last alias definition win
                                            ' instead of Add throwing.
                                            If welneNexXMLnameConversionList.ContainsKey(newMapName) Then welneNexXMLnameConversionList.Remove(newMapName)
                                            welneNexXMLnameConversionList.Add(newMapName, postransname)
                                        End If

                                        If welneNexList.ContainsKey(postransname) Then
                                            recCreated = welneNexList(postransname)
                                        Else
                                            recCreated = New conversionListClass
                                            welneNexList.Add(postransname, recCreated)
                                        End If

                                        ' Entry 0 is the mapping name; every further entry on the
                                        ' line is an instruction for this mapping, such as a
                                        ' default and onlyOnCreate.
                                        For count As Long = 1 To lineEntries.Length - 1
                                            Call processFunctionsAndWords(recCreated, lineEntries, line, count)
                                        Next
                                    Else
                                        logMappingError(line, "Line not WelneNexName/Command")
                                    End If
                                End If
                        End Select
                    End If
                End If
NextLine:
                line = Tools.text.ExtractCode(txt, True, Chr(10)) & "," : line = line.Replace(Chr(10), "") : line = line.Replace(Chr(13), "")
            Loop
        Catch ex As Exception
            ' Any exception abandons the rest of the text; lineCount gives the last accepted rule
            ' line, not the physical line number.
            Status.LogAndRecordErrorMessage("Exception reading line " & lineCount & " " & ex.Message)

        End Try
    End Sub

    '*
    '* Process Functions called form the MappingsClass that reads the line of text from the Conversion File and calls the
    '* required function to actually start the conversion
    '*
    Public Sub processFunctionsAndWords(rec As conversionListClass, lineEntries() As String, lineFromMappings As String, count As Long)

        If lineEntries(count) = "" Then Return
        Dim instructionWord As String = ""
        Dim parameters As String = ""
        Dim equalsName As String = ""
        '  'Got a line with a needed postransname has stripped out the possible characters but need to split to get the function
        '  'Dim function As Decision Code [what the function says what happens] - what variables are there to pass
        Call parseCommandAndParams(lineEntries(count), instructionWord, equalsName, parameters)

        ' Instruction words are matched case-insensitively.
        instructionWord = UCase(instructionWord)

        ' Commas inside brackets were kept by EncodeChars, so a single quoted list stays one entry
        ' here.
        Dim paramEntries() As String = Tools.text.ExtractTextToArray(parameters, "¬")
        Select Case instructionWord
            Case "LISTPAIR", "LISTPAIRREQUIRED"
                '* must only specify the list as the amount is implied from the mapping that is being processd
                If paramEntries.Length = 1 Then
                    GetConversionListFromLine(rec.conversionPairs, Tools.text.extractFromFrontAndBack(paramEntries(0), Chr(34)))
                Else
                    logMappingError(lineFromMappings, "listPair should have 1 parameter")
                End If
                '** #1225 - should be one for required conversions
                If instructionWord.Contains("REQUIRED") Then rec.conversionPairsRequired = True
            Case "FILELISTPAIR", "FILELISTPAIRREQUIRED"
                '* all parameters by name are now accepted also surrounded by Quotes as the tool works better like that
                If paramEntries.Length = 1 Then
                    '* Need to get the file name that contains the list with the delimiting go back to the spec
                    Dim cdl As String = ""
                    Try
                        Call Tools.file.ReadFileToText(SystemSettings.Paths.Settings & "\" & Tools.text.extractFromFrontAndBack(paramEntries(0), Chr(34)), cdl)
                    Catch ex As Exception
                        logMappingError(lineFromMappings, "Could not find conversion file " & SystemSettings.Paths.Settings & "\" & paramEntries(0) & " specified in conversion settings")
                    End Try

                    If cdl <> "" Then
                        Dim line As String = Tools.text.ExtractCode(cdl, True, Chr(13)) & ",", bit1 As String, bit2 As String
                        ' A blank line ends the list, and a line with no second value is skipped.
                        Do While Not line.Length < 5
                            line = Tools.text.StripHiddenAndTrim(line)
                            bit1 = Tools.text.ExtractCode(line, True, ",")
                            bit2 = Tools.text.ExtractCode(line, True, ",")
                            If bit2 <> "" Then
                                Dim s As String = Tools.text.extractFromFrontAndBack(Trim(bit1), Chr(34))
                                ' Unlike listPair, a file list keeps the first value for a key and
                                ' never clears existing pairs.
                                If Not rec.conversionPairs.ContainsKey(s) Then rec.conversionPairs.Add(s, Trim(Tools.text.extractFromFrontAndBack(bit2, Chr(34))))

                            End If
                            line = Tools.text.ExtractCode(cdl, True, Chr(13)) & ","
                        Loop
                    End If
                    ' The required flag is set whether or not the file could be read.
                    If instructionWord.Contains("REQUIRED") Then rec.conversionPairsRequired = True
                Else
                    logMappingError(lineFromMappings, "fileListPair should have 1 parameter")
                End If
            Case "USERFIELD"
                Dim List As String() = Tools.text.ExtractTextToArray(parameters, ",")
                If List.Length > 1 Then
                    rec.userFieldName = Tools.text.extractFromFrontAndBack(List(0), Chr(34))
                    rec.userDataType = List(1)
                    ' Without a third parameter the length keeps its earlier value, 0 on a new
                    ' record; Val turns non-numeric text into 0.
                    If List.Length = 3 Then rec.userLength = Val(List(2))
                    ' Only the first letter of the data type is checked, so any type starting with
                    ' T counts as text.
                    If UCase(Left(rec.userDataType, 1)) = "T" And rec.userLength = 0 Then logMappingError(lineFromMappings, "Set user field to text but not set length")
                Else
                    logMappingError(lineFromMappings, "userField() should have 3 parameters")
                End If
            Case "DEFAULT"
                'Default value for a field - only used in the createsagerecord function
                If paramEntries.Length = 1 Then
                    rec.defaultValue = Tools.text.extractFromFrontAndBack(paramEntries(0), Chr(34))
                Else
                    logMappingError(lineFromMappings, "default should have 1 parameter")
                End If
            Case "ONLYONCREATE"
                rec.onlyOnCreate = True
        End Select
    End Sub

    '*
    '* Reports problems with the Mapping file.
    '*
    Public Sub logMappingError(line As String, errorTxt As String)
        Status.LogAndRecordErrorMessage("Mapping ERROR:Line " & lineCount & " " & errorTxt & " '" & line & "'")
    End Sub

    '*
    '* Processes the List of Conversion Pair
    '*
    Public Sub GetConversionListFromLine(conversionPairs As Dictionary(Of String, String), List As String)
        ' Entries are read as alternating key and value, so "GBP,1,USD,2" gives GBP to 1 and USD
        ' to 2. Empty entries are dropped first, an odd last key is ignored, and a repeated key
        ' makes Add throw.
        Dim conversion As String() = List.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        ' Clearing means a later listPair for the same mapping replaces the earlier pairs rather
        ' than adding to them.
        conversionPairs.Clear()
        Dim state As Long = 0
        Dim check As String = ""
        For Each code As String In conversion
            If state = 0 Then
                check = Trim(code)
                state = 1
            Else
                conversionPairs.Add(check, Trim(code))
                state = 0
            End If
        Next
    End Sub

    '*
    '* Encode the Characters for processing mapping lines
    '*
    Public Function EncodeChars(line As String) As String

        On Error Resume Next

        Dim newline As String = ""
        Dim count As Long = 0
        Dim inBrackets As Boolean = False
        Dim dup As Long = 0
        For count = 1 To Len(line)
            Dim cc As String = Mid(line, count, 1)
            Dim charCode As Long = Asc(cc) ' read a character
            ' Control characters, including tabs, CR and LF, are dropped.
            If charCode > 31 Then
                If inBrackets = False Then
                    If cc = "/" Then
                        ' dup counts consecutive slashes outside brackets; the second one ends the
                        ' line as a comment, so "//" inside brackets is kept.
                        dup += 1
                        If dup = 2 Then
                            If newline.Length > 2 Then newline = newline.Substring(0, newline.Length - 1) '* had to set back 1 pos on translation files were the comment was without a preceding comma.
                            newline = Trim(newline) '* strip out trailing spaces so that the comments can be deleted if required
                            Exit For
                        End If
                    Else
                        dup = 0
                    End If
                    ' Brackets become Chr(210) and Chr(217) and top-level commas become "¬", so
                    ' the "¬" split and parseCommandAndParams can tell parameter text from
                    ' instruction separators; commas and spaces inside brackets are kept.
                    If cc = "(" Then inBrackets = True : cc = Chr(210)
                    If cc = "," And inBrackets = False Then cc = "¬"
                    ' Spaces outside brackets are removed, so "list Pair" reads as "listPair".
                    If cc = " " Then Continue For
                    newline &= cc
                Else
                    If cc = ")" Then inBrackets = False : cc = Chr(217)
                    newline &= cc
                End If
            End If
        Next
        Return newline
    End Function

    '*
    '* Extracts the Command and parameters and checks for new name
    '*
    Public Sub parseCommandAndParams(wordAndCommand As String, ByRef commandWord As String, ByRef newName As String, ByRef Parameters As String)

        On Error Resume Next

        commandWord = ""
        Parameters = ""

        newName = "" ' important these values are set here - because they may not get overwritten and on return from this function you create an error in the calling routine. As they are ByRef you end up overwriting the values with their lagging from previous read.
        '9 now just parse

        Dim count As Long = 0
        Dim inBrackets As Boolean = False
        Dim afterEquals As Boolean = False
        For count = 1 To Len(wordAndCommand)
            Dim cc As String = Mid(wordAndCommand, count, 1)
            Dim charCode As Long = Asc(cc) ' read a character 
            If charCode > 31 Then
                If inBrackets = False Then
                    ' Chr(210) starts the parameters and Chr(217) ends them; text after "=" and
                    ' before the bracket is the new name, so "field=xy(...)" gives command "field"
                    ' and new name "xy". An "=" inside brackets stays in the parameters.
                    If cc = Chr(210) Then inBrackets = True : Continue For
                    If cc = "=" Then afterEquals = True : Continue For
                    If afterEquals = True Then
                        newName &= cc
                    Else
                        commandWord &= cc
                    End If
                Else
                    If cc = Chr(217) Then Exit For
                    Parameters &= cc
                End If
            End If
        Next
        '* return the command word
        commandWord = Tools.text.ExtractFirstWord(commandWord, " ")
    End Sub

    '*
    '* Retrieves the default value and the only-on-create flag for a mapping
    '*
    Public Function getValuesFor_DoesFieldHaveValue(PostransName As String, ByRef DefaultValue As String, ByRef OnlyUpdateIfNewRecord As Boolean) As Boolean

        ' When no mapping exists the ByRef outputs are left unchanged.
        If welneNexList.ContainsKey(PostransName) Then
            Dim checkMapping As conversionListClass = welneNexList(PostransName)
            DefaultValue = checkMapping.defaultValue
            OnlyUpdateIfNewRecord = checkMapping.onlyOnCreate
            checkMapping = Nothing
            getValuesFor_DoesFieldHaveValue = True
        Else
            getValuesFor_DoesFieldHaveValue = False
        End If
    End Function

    '*
    '* Returns a switch value from a mapping list.
    '*
    Public Function getSwitchValue(switchName As String) As Boolean

        ' Unknown switches read as False.
        If switches.ContainsKey(switchName.ToUpper) Then Return switches(switchName.ToUpper)
        Return False
    End Function

    '*
    '* Two conversion list lookups to convert the names
    '*
    Public Function applyConversionIfNeedBe(PostransName As String, ConversionListName As String,
                        OptionalXMLnameIfConverted As String, ByRef valueRedIn As String) As Boolean
        Dim Give_warning_missing_conversion As Boolean = False
        'CONVERSION LIST - with mapping .ie. references in the user selected list in the MAPPINGS file
        If welneNexList.ContainsKey(PostransName) Then
            Dim recCreated As conversionListClass = welneNexList(PostransName)
            Give_warning_missing_conversion = recCreated.conversionPairsRequired
            If Not IsNothing(recCreated.conversionPairs) Then
                If recCreated.conversionPairs.Count > 0 Then
                    If recCreated.conversionPairs.ContainsKey(valueRedIn) Then
                        valueRedIn = recCreated.conversionPairs(valueRedIn)
                        Return True
                    End If
                End If
            End If
            recCreated = Nothing
        End If
        'CONVERSION LIST
        If ConversionListName <> "" Then
            If conversionsLISTList.ContainsKey(ConversionListName) Then
                Dim recCreated As conversionListClass = conversionsLISTList(ConversionListName)
                If Not IsNothing(recCreated.conversionPairs) Then
                    If recCreated.conversionPairs.Count > 0 Then
                        If recCreated.conversionPairs.ContainsKey(valueRedIn) Then
                            valueRedIn = recCreated.conversionPairs(valueRedIn)
                            Return True
                        End If
                    End If
                End If
                recCreated = Nothing
            End If
        End If
        ' The warning and the import stop follow only when the field's mapping is marked required
        ' and neither list matched.
        If Give_warning_missing_conversion Then
            Status.LogAndRecordWarningMessage(PostransName & " (" & OptionalXMLnameIfConverted & ") has a value of ." & valueRedIn & " but not found in defined conversion list ")
            Globals.Status.StopImportDueToConversionError = True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Filled by mappingCustomerCodeCounter and cleared by mappingReset.
    ''' </summary>
    Public Class mappingCounterClass
        Public prefix As String = ""
        Public accountFieldName As String = ""
    End Class

    '*
    '* The conversionList class which is fed into the mappings list during processMappingsFile
    '*
    Public Class conversionListClass
        Public defaultValue As String = ""
        Public onlyOnCreate As Boolean = False
        Public conversionPairs As New Dictionary(Of String, String)
        Public conversionPairsRequired As Boolean = False
        Public userFieldName As String = ""
        Public userDataType As String = ""
        Public analysisFieldName As String = ""
        Public userLength As Long = 0
    End Class

End Class
