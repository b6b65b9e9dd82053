Imports System.data
Imports System.Data.OleDb
Imports System.Xml

Public Class transactionLinesObjClass
    Inherits FieldClass

    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.New(theEntityName, mappingPrefix)
    End Sub
    ''' <summary>
    ''' Reads one transaction line's fields using the "TL" mapping code. Returns True only when the
    ''' read succeeds; otherwise nothing is returned and the function gives False.
    ''' </summary>
    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, Status As StatusClass) As Boolean

        ' Routine to import the XML for this record
        ' As this Read routine is called by the parent lines have already been skipped

        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"

        ' Set the values to default
        Status.SetDefaultValuesWhenWrittingFields = True

        ' Read in all the field values
        If ReadInFieldValuesFromXML(EntityName, "TL", myXmlTextReader, Status) Then


            Return True
        End If

    End Function

End Class
