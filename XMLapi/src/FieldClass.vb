Imports System.Xml
Imports System.Globalization

''' <summary>
''' Base of every entity read from an XML record. ReadInFieldValuesFromXML keeps the record's
''' values by field name (an alias from the mapping file resolves to its field), and
''' DoesFieldValueNeedUpdating / GetLastValue hand them out one at a time with the mapping file's
''' conversions, defaults and onlyOnCreate applied. XMLdata carries the values to the
''' per-application object, which is built with the same name and prefix.
''' </summary>
Public Class FieldClass
    Public EntityName As String = ""
    Public mappingPrefix As String = ""

    Private values As New Dictionary(Of String, String)      ' field name upper-cased -> value as read
    Private xmlNames As New Dictionary(Of String, String)    ' field name upper-cased -> tag as written in the XML
    Private tagsRead As New HashSet(Of String)               ' asked for, or already reported as not read
    Private lastValue As String = ""
    ' Entities whose record may exist already (customer, supplier, project, product): the mapping
    ' file's default and onlyOnCreate apply to them only when Status.AddingNewRecord says the record
    ' is new. Every transaction is new.
    Private Shared ReadOnly RecordPrefixes() As String = {"C_", "U_", "J_", "P_"}
    Private status_ As StatusClass

    Public Sub New()
    End Sub

    Public Sub New(theEntityName As String, mappingPrefix As String)
        EntityName = theEntityName
        Me.mappingPrefix = mappingPrefix
    End Sub

    ''' <summary>
    ''' The status this object logs to; the global one until a caller sets its own.
    ''' </summary>
    Public Property Status As StatusClass
        Get
            If IsNothing(status_) Then Return Globals.Status
            Return status_
        End Get
        Set(value As StatusClass)
            status_ = value
        End Set
    End Property

    ''' <summary>
    ''' The values read from the record, as text. Setting it replaces this object's values.
    ''' </summary>
    Public Property XMLdata As String
        Get
            Dim sb As New Text.StringBuilder
            Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                w.WriteStartElement("fields")
                For Each kv In values
                    w.WriteStartElement("f")
                    w.WriteAttributeString("k", kv.Key)
                    w.WriteAttributeString("n", xmlNames(kv.Key))
                    w.WriteString(kv.Value)
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
            Return sb.ToString
        End Get
        Set(value As String)
            values.Clear() : xmlNames.Clear() : tagsRead.Clear()
            If value = "" Then Return
            Dim doc As New XmlDocument
            doc.LoadXml(value)
            For Each f As XmlElement In doc.DocumentElement.ChildNodes
                values(f.GetAttribute("k")) = f.InnerText
                xmlNames(f.GetAttribute("k")) = f.GetAttribute("n")
            Next
        End Set
    End Property

#Region "read in DB"
    ''' <summary>
    ''' Adds the tags of TypeCode whose PostransName starts with FieldsPreFix (all of them when it
    ''' is blank) to the global fieldMappingInfo, keyed KeyPrefix (this object's mappingPrefix when
    ''' blank) plus the upper-cased PostransName. Headings (DataTypeID 1) are left out.
    ''' </summary>
    Public Function ReadInSettingsFromAccessDB(DBConnectionString As String, TypeCode As String, FieldsPreFix As String, KeyPrefix As String) As Boolean
        If KeyPrefix = "" Then KeyPrefix = mappingPrefix
        If IsNothing(fieldMappingInfo) Then fieldMappingInfo = New Dictionary(Of String, fieldMappingInfoClass)

        Dim myconnection As New System.Data.OleDb.OleDbConnection(DBConnectionString)
        Try
            myconnection.Open()
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Error in opening settings DB " + DBConnectionString + vbNewLine + "ErrorMessage: " + ex.Message, "")
            Return False
        End Try

        Dim mySQL As String
        If FieldsPreFix <> "" Then
            mySQL = "SELECT tags.* FROM (tags) WHERE TypeCode=? and DataTypeID>1 " & " and PostransName like ? order by DisplayOrder;"
        Else
            mySQL = "SELECT tags.* FROM (tags) WHERE TypeCode=? " & " order by DisplayOrder;"
        End If
        Try
            Dim mycommand As New System.Data.OleDb.OleDbCommand(mySQL, myconnection)
            mycommand.Parameters.AddWithValue("@TypeCode", TypeCode)
            If FieldsPreFix <> "" Then mycommand.Parameters.AddWithValue("@PostransName", FieldsPreFix & "%")
            Dim rs = mycommand.ExecuteReader
            While rs.Read
                If rs("DataTypeID") > 1 Then
                    Dim tag As New fieldMappingInfoClass
                    With tag
                        .TagID = rs("TagID")
                        .PostransName = Trim(rs("PostransName"))
                        .XMLAtribute = .PostransName
                        .ConversionList = Tools.Text.NullToBlank(rs("ConversionList_"), "")
                        If Tools.Text.NullToBlank(rs("XMLConversionList"), "") <> "" Then .ConversionList = Tools.Text.NullToBlank(rs("XMLConversionList"), "")
                        .ConID = Tools.Text.NullToZero(rs("ConID_"), 0)
                        ' A list check (ConID 1, 3) names the mapping file list its values convert
                        ' through after the comma ("50,CountryCode"): the LISTCOUNTRYCODE list is
                        ' "CountryCode", the LISTCURRENCYCODE one "Cur".
                        If .ConID = 1 Or .ConID = 3 Then .ConversionListName = Tools.Text.NullToBlank(rs("ConversionList_"), "") : .ConversionListName = Mid(.ConversionListName, InStr(.ConversionListName, ",") + 1)
                        .DataTypeID = rs("DataTypeID")
                        .TextLen = Tools.Text.NullToZero(rs("TextLen"), 0)
                        .Description = Tools.Text.NullToBlank(rs("Description_"), "")
                        .SQLName = Tools.Text.NullToBlank(rs("SQLName_"), "")
                        .STOPcode = CBool(Tools.Text.NullToZero(rs("STOP"), 0))
                        .ProcessManuallyImport = CBool(Tools.Text.NullToZero(rs("ProcessManuallyImport"), 0))
                        .SQLPrimaryKey = CBool(Tools.Text.NullToZero(rs("Eof"), 0))
                        .DefaultValue = Tools.Text.NullToBlank(rs("DefaultValue_"), "")
                    End With
                    fieldMappingInfo(KeyPrefix & UCase(tag.PostransName)) = tag
                End If
            End While
            rs.Close()
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("Error in reading tags " + TypeCode + " from DB " + DBConnectionString + vbNewLine + "ErrorMessage: " + ex.Message, "")
            Return False
        Finally
            myconnection.Close()
        End Try
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Reads the record element the reader stands on up to its end tag. Each child element is a
    ''' field, except a line entity's element (TransactionLine, NomLine, MoveLine), which is read
    ''' into the next line object of its collection. Returns False on malformed XML.
    ''' </summary>
    Public Function ReadInFieldValuesFromXML(theEntityName As String, code As String, myXmlTextReader As XmlTextReader, Status As StatusClass) As Boolean
        values.Clear() : xmlNames.Clear() : tagsRead.Clear()
        Try
            Dim r As XmlTextReader = myXmlTextReader
            If r.IsEmptyElement Then Return True
            Dim depth As Integer = r.Depth
            Do While r.Read()
                If r.NodeType = XmlNodeType.EndElement And r.Depth = depth Then Exit Do
                If r.NodeType = XmlNodeType.Element And r.Depth = depth + 1 Then
                    Dim name As String = r.LocalName
                    If Not IsNothing(xmlObj) AndAlso String.Compare(name, xmlObj.transactionLinesObj.entityName, True) = 0 Then
                        xmlObj.transactionLinesObj.getNexttransactionLinesObj().ImportXMLRecord(r, Status)
                    ElseIf Not IsNothing(xmlObj) AndAlso String.Compare(name, xmlObj.transactionNomLinesObj.entityName, True) = 0 Then
                        xmlObj.transactionNomLinesObj.getNexttransactionLinesObj().ImportXMLRecord(r, Status)
                    ElseIf Not IsNothing(xmlObj) AndAlso String.Compare(name, xmlObj.transactionAdjLinesObj.entityName, True) = 0 Then
                        xmlObj.transactionAdjLinesObj.getNexttransactionLinesObj().ImportXMLRecord(r, Status)
                    Else
                        Dim key As String = ResolveName(name, code)
                        values(key) = Trim(ReadElementText(r))
                        xmlNames(key) = name
                    End If
                End If
            Loop
            Return True
        Catch ex As Exception
            Status.LogAndRecordErrorMessage("XML of " & theEntityName & " cannot be read: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The field an XML tag fills: the tag itself when this entity maps it, else the field the
    ''' mapping file names it an alias of ("CUCODE=AccountRef" lets &lt;AccountRef&gt; fill CuCode).
    ''' </summary>
    Private Function ResolveName(name As String, code As String) As String
        Dim key As String = UCase(name)
        If IsNothing(fieldMappingInfo) OrElse fieldMappingInfo.ContainsKey(mappingPrefix & key) OrElse IsNothing(mappings) Then Return key
        Dim found As String = ""
        If mappings.welneNexXMLnameConversionList.TryGetValue(UCase(Left(code, 2)) & key, found) AndAlso fieldMappingInfo.ContainsKey(mappingPrefix & found) Then Return found
        For Each kv In mappings.welneNexXMLnameConversionList
            If kv.Key.Length > 2 AndAlso kv.Key.Substring(2) = key AndAlso fieldMappingInfo.ContainsKey(mappingPrefix & kv.Value) Then Return kv.Value
        Next
        Return key
    End Function

    ''' <summary>
    ''' The text of the element the reader stands on; leaves the reader on its end tag.
    ''' </summary>
    Private Function ReadElementText(r As XmlTextReader) As String
        If r.IsEmptyElement Then Return ""
        Dim depth As Integer = r.Depth
        Dim sb As New Text.StringBuilder
        Do While r.Read()
            If r.NodeType = XmlNodeType.EndElement And r.Depth = depth Then Exit Do
            If r.NodeType = XmlNodeType.Text Or r.NodeType = XmlNodeType.CDATA Or r.NodeType = XmlNodeType.SignificantWhitespace Then sb.Append(r.Value)
        Loop
        Return sb.ToString
    End Function

    ''' <summary>
    ''' True when the record gives tagName a value (a blank tag gives none), or, with defaults on in
    ''' Status and a record being created, when the mapping file gives it a default; GetLastValue
    ''' then returns it, converted by the mapping file's lists. A field marked onlyOnCreate is left
    ''' alone on an existing record unless KeyField is set. A value missing from a required list is
    ''' an error and is not used.
    ''' </summary>
    Public Function DoesFieldValueNeedUpdating(tagName As String, Status As StatusClass, Optional KeyField As Boolean = False) As Boolean
        Dim key As String = UCase(tagName)
        lastValue = ""
        Status.LastFieldNameProcessed = tagName
        tagsRead.Add(key)

        Dim DefaultValue As String = ""
        Dim OnlyOnCreate As Boolean = False
        If Not IsNothing(mappings) Then mappings.getValuesFor_DoesFieldHaveValue(key, DefaultValue, OnlyOnCreate)
        Dim creating As Boolean = Status.AddingNewRecord Or Array.IndexOf(RecordPrefixes, mappingPrefix) < 0
        If OnlyOnCreate And Not KeyField And Not creating Then Return False

        Dim v As String = ""
        If values.TryGetValue(key, v) AndAlso v <> "" Then
            If Not IsNothing(mappings) Then
                Dim listName As String = ""
                If Not IsNothing(fieldMappingInfo) AndAlso fieldMappingInfo.ContainsKey(mappingPrefix & key) Then listName = fieldMappingInfo(mappingPrefix & key).ConversionListName
                Dim stoppedBefore As Boolean = Status.StopImportDueToConversionError
                mappings.applyConversionIfNeedBe(key, listName, xmlNames(key), v)
                If Status.StopImportDueToConversionError And Not stoppedBefore Then
                    Status.LogAndRecordErrorMessage(tagName & " value '" & v & "' is not in its conversion list", "")
                    Return False
                End If
            End If
            lastValue = v
            Return True
        End If

        If DefaultValue <> "" And Status.SetDefaultValuesWhenWrittingFields And creating Then
            lastValue = DefaultValue
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The value found by the last DoesFieldValueNeedUpdating; AsNumber gives it as a Double.
    ''' </summary>
    Public Function GetLastValue(Optional AsNumber As Boolean = False) As Object
        If AsNumber Then Return ConvertStringToDouble(lastValue)
        Return lastValue
    End Function

    ''' <summary>
    ''' The record's tags that no mapping knows and no code asked for, one "tag = value" a line;
    ''' each is reported once.
    ''' </summary>
    Public Function GetNotReadInTag() As String
        Dim sb As New Text.StringBuilder
        For Each kv In values
            If Not tagsRead.Contains(kv.Key) AndAlso (IsNothing(fieldMappingInfo) OrElse Not fieldMappingInfo.ContainsKey(mappingPrefix & kv.Key)) Then
                sb.Append(xmlNames(kv.Key) & " = " & kv.Value & vbCrLf)
                tagsRead.Add(kv.Key)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The number in s ("1,234.50" gives 1234.5); 0 when there is none.
    ''' </summary>
    Public Function ConvertStringToDouble(s As Object) As Double
        Dim d As Double = 0
        If IsNothing(s) OrElse IsDBNull(s) Then Return 0
        If Double.TryParse(CStr(s).Trim.Replace(",", ""), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
        Return 0
    End Function

    ''' <summary>
    ''' True when d is a date within ten years back and one year ahead; d is then a Date. A bad date
    ''' is noted in the transaction's activity; the caller logs the error.
    ''' </summary>
    Public Function ValidateDate(Title As String, ByRef D As Object) As Boolean
        If Not IsDate(D) Then
            Status.LogAndRecordActivityMessage(Title & " date is invalid = '" & CStr(D) & "'")
            Return False
        End If
        D = CDate(D)
        If D > Now.AddYears(-10) And D < Now.AddYears(+1) Then Return True
        Status.LogAndRecordActivityMessage(Title & " date is invalid = " & Format(D, "ddd dd MMM yyyy"))
        Return False
    End Function
End Class
