' Reads one transaction header from XML and then hands the import to a handler chosen by the
' accounts application ID. ImportXMLRecord sets up the shared status object, resets the shared
' transaction line collection and reads the "TH" header fields through the base class. Only after
' a successful read does it call ImportTransaction. That method does work only for ID "50", where
' it passes the entity name, mapping prefix and read XMLdata to transactionObj50Class.
Option Explicit On
Imports System.Data.Odbc
Imports System.IO
Imports Microsoft.VisualBasic
Imports Sage200onlineLib

Public Class TransactionObj
    Inherits FieldClass

    ''' <summary>
    ''' Kept so ImportTransaction can build the delegate with the same entity name given to the base
    ''' class.
    ''' </summary>
    Private theEntityName_ As String = ""
    Sub New(ByVal theEntityName As String, ByVal mappingPrefix As String)
        MyBase.New(theEntityName, mappingPrefix)
        theEntityName_ = theEntityName
    End Sub

    ''' <summary>
    ''' Returns False when the header read fails; otherwise returns the delegated result, with
    ''' RecordIsLockedFlg passed through by reference.
    ''' </summary>
    Function ImportXMLRecord(ByVal myXmlTextReader As System.Xml.XmlTextReader, ByVal StatusCls As statusClass, ByRef RecordIsLockedFlg As Integer) As Boolean

        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"
        Status = StatusCls
        With Status
            .SetDefaultValuesWhenWrittingFields = True 'Set values from default settings when writting SOP values to SQL
        End With
        Status.LogAndRecordActivityMessage("Reading " & EntityName)
        ' Reset before reading so each record starts from a cleared line collection.
        xmlObj.transactionLinesObj.reset()

        If ReadInFieldValuesFromXML(EntityName, "TH", myXmlTextReader, Status) = True Then
            ImportXMLRecord = False
            Dim RecCode As String = ""
            Dim stktypeID As Integer

            ImportXMLRecord = ImportTransaction(myXmlTextReader, RecordIsLockedFlg)
        End If
        Exit Function

    End Function

    Function ImportTransaction(ByVal myXmlTextReader As System.Xml.XmlTextReader, ByRef RecordIsLockedFlg As Integer) As Boolean


        ' For "200STD", "200EXT" and any other ID, nothing runs and the function returns its
        ' default False.
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"

            Case ("50")
                'create new records object
                Dim transactionCls As New transactionObj50Class(Me.theEntityName_, mappingPrefix)
                ' Hands over the values read by ImportXMLRecord so the delegate works on the same
                ' record.
                transactionCls.XMLdata = Me.XMLdata
                ImportTransaction = transactionCls.ImportTransaction(myXmlTextReader, RecordIsLockedFlg)
                transactionCls = Nothing
            Case Else
        End Select

    End Function

End Class
