' Imports one supplier record from XML: fields are read using the "SU" prefix, and for application
' ID "50" the values are handed to a supplierObj50Class, which runs its ImportAccount.
Imports System.Xml
Imports System.Data.OleDb

Public Class supplierObjClass
    Inherits FieldClass

    Dim theEntityName_ As String = ""
    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.New(theEntityName, mappingPrefix)
        theEntityName_ = theEntityName
    End Sub
    ''' <summary>
    ''' Returns False when the fields can't be read, since the result is then never assigned.
    ''' </summary>
    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, Status As StatusClass, ByRef RecordIsLockedFlg As Integer) As Boolean
        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"
        Status.SetDefaultValuesWhenWrittingFields = True
        Status.LogAndRecordActivityMessage("Reading " & EntityName)
        initialiseSwitches()
        If ReadInFieldValuesFromXML(EntityName, "SU", myXmlTextReader, Status) Then
            Dim AccountID As String = ""
            Dim ActuallyImportedAnAccount As Integer = 0
            ImportXMLRecord = ImportAccount(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
        End If
    End Function
    Sub initialiseSwitches()
    End Sub

    Function ImportAccount(Status As StatusClass, ByRef RecordIsLockedFlg As Integer, ByRef AccountID As String, ByRef ActuallyImportedAnAccount As Integer) As Boolean

        ' For "200STD", "200EXT" or any other ID nothing is imported and the result stays False.
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
            Case "50"
                Dim supplierObj50 As New supplierObj50Class(theEntityName_, mappingPrefix)
                supplierObj50.XMLdata = XMLdata
                ImportAccount = supplierObj50.ImportAccount(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
                supplierObj50 = Nothing
        End Select

    End Function
End Class
