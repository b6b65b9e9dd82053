' Imports one project record from XML. ImportXMLRecord reads the record's fields using the "PJ"
' prefix, then ImportProject picks the import path from settings.AccountsAppID. For "50" the
' values are handed to a projectObj50Class, which creates a project through acc.oWS.CreateProject
' and passes it to Import_Static_TopLevel.
Imports System.Xml
Imports System.Data.OleDb

Public Class projectObjClass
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
        If ReadInFieldValuesFromXML(EntityName, "PJ", myXmlTextReader, Status) Then
            Dim AccountID As String = ""
            Dim ActuallyImportedAnAccount As Integer = 0
            ImportXMLRecord = ImportProject(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
        End If
    End Function
    Sub initialiseSwitches()
    End Sub

    Function ImportProject(Status As StatusClass, ByRef RecordIsLockedFlg As Integer, ByRef AccountID As String, ByRef ActuallyImportedAnAccount As Integer) As Boolean

        ' For "200STD", "200EXT" or any other ID nothing is imported and the result stays False.
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
            Case "50"
                Dim projectObj50 As New projectObj50Class(theEntityName_, mappingPrefix)
                ' projectObj50 is a separate instance, so the values read here have to be copied
                ' across before the import.
                projectObj50.XMLdata = XMLdata
                ImportProject = projectObj50.ImportProject(Status, RecordIsLockedFlg, AccountID, ActuallyImportedAnAccount)
                projectObj50 = Nothing
        End Select

    End Function
End Class

Public Class projectObj50Class
    Inherits asage50BaseObjClass

    Public Sub New(theEntityName As String, mappingPrefix_ As String)
        MyBase.New(theEntityName, mappingPrefix_)
    End Sub

    Public Function ImportProject(Status As StatusClass, ByRef RecordIsLockedFlg As Integer, ByRef AccountID As String, ByRef ActuallyImportedAnAccount As Integer) As Boolean
        Dim returnCode As Boolean
        LastErrorPosition = EntityName & " : " & "Initalisation"
        returnCode = False
        Status.StopImportDueToConversionError = False
        Dim thisObj = acc.oWS.CreateProject()
        importType = zSage50importType.Sage50proj

        ' Unlike the product import, Nothing is passed in place of a fields collection.
        returnCode = Import_Static_TopLevel("Project", "PjCode", "Reference", "Name", thisObj, Nothing, False)

        acc.customer.ResetAllCache()
        thisObj = Nothing
        Return returnCode
    End Function



End Class
