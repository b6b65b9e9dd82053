Imports System.Xml

''' <summary>
''' The file's &lt;settings&gt; record: values that steer the import of the records after it, such
''' as the company to post to.
''' </summary>
Public Class settingObjClass
    Inherits FieldClass

    Public Sub New(theEntityName As String, mappingPrefix As String)
        MyBase.New(theEntityName, mappingPrefix)
    End Sub

    Public Function ImportXMLRecord(myXmlTextReader As XmlTextReader, Status As StatusClass, ByRef RecordIsLockedFlg As Integer) As Boolean
        LastErrorPosition = EntityName & " : ImportXMLRecord : Initialisation of XML file read"
        Return ReadInFieldValuesFromXML(EntityName, "", myXmlTextReader, Status)
    End Function

    ''' <summary>
    ''' The company named by &lt;companyCode&gt;; "" when the file names none.
    ''' </summary>
    Public Function GetCompanyCode() As String
        If DoesFieldValueNeedUpdating("companyCode", Status, True) Then Return GetLastValue()
        Return ""
    End Function
End Class
