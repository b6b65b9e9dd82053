''' <summary>
''' Imports a customer account by creating a SalesRecord object from the accounts workspace and
''' handing it, with customer code, reference and name field names, to the base class's static
''' top-level import.
''' </summary>
Public Class customerObj50Class
    Inherits asage50BaseObjClass

    Sub New(theEntityName As String, mappingPrefix_ As String)
        MyBase.New(theEntityName, mappingPrefix_)
    End Sub
    Public Overloads Function ImportAccount(ByVal Status As StatusClass, ByRef RecordIsLockedFlg As Integer, ByRef AccountID As String, ByRef ActuallyImportedAnAccount As Integer) As Boolean
        Globals.LastErrorPosition = EntityName & " : Initalisation"


        ImportAccount = False
        ' Cleared before each import so a stale conversion-error flag cannot stop this run.
        Status.StopImportDueToConversionError = False
        Dim S As Object
        S = Globals.acc.oWS.CreateObject("SalesRecord")
        importType = zSage50importType.Sage50Cust

        ImportAccount = Import_Static_TopLevel("Customer", "CuCode", "ACCOUNT_REF", "NAME", S, S.Fields, False)
        ' Runs whatever the import returned, so customer cache is always cleared afterwards.
        Globals.acc.customer.ResetAllCache()
        S = Nothing

    End Function
End Class
