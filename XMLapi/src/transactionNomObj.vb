Imports System.data
Imports System.Data.OleDb
Imports System.Xml

Public Class TransactionNomObj
    Inherits FieldClass

    Dim theEntityName_ As String = ""
    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.new(theEntityName, mappingPrefix)
        ' Kept so ImportTransaction can build the Sage 50 object with the same entity name.
        theEntityName_ = theEntityName
    End Sub
    ''' <summary>
    ''' Reads a nominal journal header under the "NH" code, then imports it. RecordIsLockedFlg is
    ''' passed ByRef so the caller sees what the product import sets.
    ''' </summary>
    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, StatusCls As StatusClass, ByRef RecordIsLockedFlg As Integer) As Boolean

        ' Routine to import the XML for this record
        ' As this Read routine is called by the parent lines have already been skipped

        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"

        ' ImportTransaction takes no status argument, so it uses the one stored here.
        Status = StatusCls


        ' Set the values to default
        Status.SetDefaultValuesWhenWrittingFields = True

        Status.LogAndRecordActivityMessage("Reading " & EntityName)

        '  reset line record
        xmlObj.transactionNomLinesObj.reset()


        If ReadInFieldValuesFromXML(EntityName, "NH", myXmlTextReader, Status) Then  ' get the field values
            ' import the transaction
            Return ImportTransaction(myXmlTextReader, RecordIsLockedFlg)
        End If

    End Function
    Public Function ImportTransaction(myXmlTextReader As XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean

        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
            ' Sage 50 import is done by a separate class that receives this object's XMLdata. Its
            ' return value is passed back unchanged.
            Case "50"
                ' Open the transaction object
                Dim transObj50 As New transactionNomObj50Class(theEntityName_, mappingPrefix)
                transObj50.XMLdata = XMLdata
                ImportTransaction = transObj50.ImportTransaction(myXmlTextReader, RecordIsLockedFlg)
                transObj50 = Nothing

        End Select

    End Function


End Class
