' Reads one customer's fields from the XML reader under the "CU" prefix, then imports them into
' the accounts application named by settings.AccountsAppID. ImportXMLRecord must read the fields
' first, because ImportAccount hands the XMLdata filled by that read to customerObj50Class, which
' does the Sage 50 import. When the read fails, ImportXMLRecord returns False without importing.
Imports System.Xml

''' <summary>
''' Reads one customer record with field prefix "CU" and dispatches its import by accounts
''' application.
''' </summary>
Public Class customerObjClass
    Inherits FieldClass

    ''' <summary>
    ''' Kept so ImportAccount can build the Sage 50 object under the same entity name.
    ''' </summary>
    Dim theEntityName_ As String = ""
    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.New(theEntityName, mappingPrefix)
        theEntityName_ = theEntityName
    End Sub
    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, Status As StatusClass, ByRef RecordIsLockedFlg As Integer) As Boolean
        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"
        Status.SetDefaultValuesWhenWrittingFields = True
        Status.LogAndRecordActivityMessage("Reading " & EntityName)
        If ReadInFieldValuesFromXML(EntityName, "CU", myXmlTextReader, Status) Then
            Dim AccountID As String = ""
            Dim ActuallyImportedAnAccount As Integer = 0
            ' AccountID and the imported-account count are locals here, so only the Boolean result
            ' reaches the caller.
            ImportXMLRecord = ImportAccount(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
        End If
    End Function

    Function ImportAccount(Status As StatusClass, ByRef RecordIsLockedFlg As Integer, ByRef AccountID As String, ByRef ActuallyImportedAnAccount As Integer) As Boolean

        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
            Case "50"
                Dim customerObj50 As New customerObj50Class(theEntityName_, mappingPrefix)
                customerObj50.XMLdata = XMLdata
                ImportAccount = customerObj50.ImportAccount(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
                customerObj50 = Nothing
        End Select

    End Function
End Class
