Imports System.IO
Imports Xunit
Imports XMLapi.Globals

Public Class ImportTests
    Inherits ProgramTestBase

    <Fact>
    Public Sub NewCustomerIsAddedAndTheFileMoved()
        Dim f As String = DropInIN("cust.xml", "<Customer><CuCode>NEW001</CuCode><CuName>New Customer Ltd</CuName><CuAddress1>1 High St</CuAddress1></Customer>")
        importFiles.ImportAllFilesInDirectory(True)
        Assert.False(File.Exists(f))
        Assert.True(File.Exists(InDir & "\ImportedXML\cust.xml"))
        Assert.Contains("ACCOUNT_REF=NEW001", Table("SalesRecord"))
        Assert.Contains("New Customer Ltd", Table("SalesRecord"))
    End Sub
End Class
