Imports System.data
Imports System.Data.OleDb
Imports System.Xml

Public Class TransactionAdjObj
    Inherits FieldClass

    Dim theEntityName_ As String = ""
    Public Sub initialiseSwitches()

    End Sub
    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.new(theEntityName, mappingPrefix)
        theEntityName_ = theEntityName
    End Sub
    ''' <summary>
    ''' Reads an adjustment header under the "AH" code, then imports it. RecordIsLockedFlg is passed
    ''' ByRef down to the product-specific import, so the caller sees whatever that import sets.
    ''' </summary>
    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, StatusCls As StatusClass, ByRef RecordIsLockedFlg As Integer) As Boolean

        ' Routine to import the XML for this record
        ' As this Read routine is called by the parent lines have already been skipped

        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"

        ' Kept in the inherited Status because ImportTransaction takes no status argument and
        ' relies on this one.
        Status = StatusCls


        ' Set the values to default
        Status.SetDefaultValuesWhenWrittingFields = True

        Status.LogAndRecordActivityMessage("Reading " & EntityName)

        'read in all the switches
        initialiseSwitches()

        ' reset line records
        xmlObj.transactionAdjLinesObj.reset()

        If ReadInFieldValuesFromXML(EntityName, "AH", myXmlTextReader, Status) Then  ' get the field values
            ' Import the transaction
            Return ImportTransaction(myXmlTextReader, RecordIsLockedFlg)

        End If
    End Function
    Public Function ImportTransaction(myXmlTextReader As XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
            ' Sage 50 is handled by a separate class built with this entity name and mapping
            ' prefix. It is given this object's XMLdata, and its result becomes this function's
            ' result.
            Case "50"
                ' Open the transaction object
                Dim transObj50 As New transactionAdjObj50Class(theEntityName_, mappingPrefix)
                transObj50.XMLdata = XMLdata
                ImportTransaction = transObj50.ImportTransaction(myXmlTextReader, RecordIsLockedFlg)
                transObj50 = Nothing

        End Select

    End Function


End Class
