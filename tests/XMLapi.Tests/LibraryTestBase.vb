Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Sage200onlineLib
Imports Xunit

' The library keeps its client, company and cache settings in module-level state.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh copy of the library's example data (Sage200onlineLib/example/APIData,
''' linked into the output as APIData) as the replacement client's folder, a cache folder inside it,
''' and the library opened on the first company, ACME01.
''' </summary>
Public MustInherit Class LibraryTestBase
    Implements IDisposable

    Protected ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "XMLapiTests_" & Guid.NewGuid.ToString("N"))
    Protected ReadOnly CacheFolder As String = Path.Combine(DataFolder, "cache")
    Protected acc As New sage200online

    Protected Sub New()
        ProgramTestBase.CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "APIData"), DataFolder)
        Environment.SetEnvironmentVariable("APICLIENT_DATA_FOLDER", DataFolder)
        acc.initialise("XMLapi.Tests", CacheFolder, 60, False)
        Assert.True(acc.ChangeOrOpenCompany("ACME01", False), acc.getLastErrorMessage())
        acc.curDB.settings.baseCurrencyCode = "GBP"
    End Sub

    ''' <summary>The rows the replacement holds in one of ACME01's collections.</summary>
    Protected Function Stored(collection As String) As JArray
        Return JArray.Parse(File.ReadAllText(Path.Combine(DataFolder, "site1", "1", collection & ".json")))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        acc.CloseDatabaseALL()
        Directory.Delete(DataFolder, True)
    End Sub
End Class
