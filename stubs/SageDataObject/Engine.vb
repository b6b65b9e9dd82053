' Plain stand-in for the desktop accounts' data objects (SDO): engine, workspaces, company list and the versioned engine names.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq

Namespace SageDataObjectStandIn

    ''' <summary>The engine. Never registered: IsRegistered stays False and Register always fails.</summary>
    Public Class SdoEngine
        Public ReadOnly Property Workspaces As SdoWorkspaces
        Public ReadOnly Property LastError As New SdoError

        Public Sub New()
            Workspaces = New SdoWorkspaces(Me)
        End Sub

        Public ReadOnly Property IsRegistered As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function Register(ParamArray args As Object()) As Boolean
            LastError.Text = "Registration is not available in the stand-in data objects."
            Return False
        End Function

        ''' <summary>Each sub-folder of dataPath holding company.txt or a table file is a company.</summary>
        Public Function GetCompanies(dataPath As String) As SdoCompanies
            Dim list As New SdoCompanies
            If Directory.Exists(dataPath) Then
                For Each d In Directory.GetDirectories(dataPath).OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase)
                    If IsCompanyFolder(d) Then list.List.Add(New SdoCompany With {.Name = CompanyName(d), .Path = d})
                Next
            End If
            Return list
        End Function

        Friend Shared Function IsCompanyFolder(folder As String) As Boolean
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return False
            Return Directory.GetFiles(folder, "*.txt").Any(Function(f) Path.GetFileName(f).Equals("company.txt", StringComparison.OrdinalIgnoreCase) OrElse
                SdoWorkspace.AllTables.Contains(Path.GetFileNameWithoutExtension(f), StringComparer.OrdinalIgnoreCase))
        End Function

        ''' <summary>First line of company.txt that is not blank and not a # comment; else the folder name.</summary>
        Private Shared Function CompanyName(folder As String) As String
            Dim f = Path.Combine(folder, "company.txt")
            If File.Exists(f) Then
                For Each l In File.ReadAllLines(f)
                    If l.Trim <> "" AndAlso Not l.StartsWith("#") Then Return l.Trim
                Next
            End If
            Return Path.GetFileName(folder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
        End Function
    End Class

    Public Class SdoError
        Public Property Text As String = ""
    End Class

    Public Class SdoWorkspaces
        Private ReadOnly engine As SdoEngine
        Friend Sub New(e As SdoEngine)
            engine = e
        End Sub
        ''' <summary>
        ''' The name argument is ignored and the new workspace is not kept in this collection, so
        ''' each call gives a separate, unnamed workspace, whereas the real engine's Workspaces.Add
        ''' names the workspace it adds and holds it in the collection.
        ''' </summary>
        Public Function Add(name As Object) As SdoWorkspace
            Return New SdoWorkspace(engine)
        End Function
    End Class

    ''' <summary>Company list: MoveFirst/MoveNext return the row (Nothing past the end), as the callers use it.</summary>
    Public Class SdoCompanies
        Friend ReadOnly List As New List(Of SdoCompany)
        Private pos As Integer = -1
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function MoveFirst() As SdoCompany
            pos = 0
            Return If(List.Count > 0, List(0), Nothing)
        End Function
        Public Function MoveNext() As SdoCompany
            pos += 1
            Return If(pos < List.Count, List(pos), Nothing)
        End Function
    End Class

    Public Class SdoCompany
        Public Name As String = ""
        Public Path As String = ""
    End Class

    ''' <summary>One open company: tables are plain files in its folder, cached and re-read when the file changes.</summary>
    Public Class SdoWorkspace
        Friend Shared ReadOnly RecordTables As String() = {"BankRecord", "NominalRecord", "ControlData", "CountryCodeData", "CurrencyData",
            "DepartmentData", "AccountStatusData", "AssetCategory", "CourierWWWData", "StockCategory", "PriceListRecord", "PriceRecord",
            "SalesRecord", "PurchaseRecord", "StockRecord", "SalesDeliveryRecord", "PurchaseDeliveryRecord", "HeaderData", "SplitData",
            "UsageData", "InvoiceRecord", "InvoiceItem", "SOPRecord", "SOPItem", "POPRecord", "POPItem", "StockTran"}
        Friend Shared ReadOnly AllTables As String() = RecordTables.Concat({"Project", "ProjectStatus", "ProjectCostCode",
            "ProjectResource", "CharityFund", "DisputedReason"}).ToArray()
        Private Shared ReadOnly PostKinds As String() = {"TransactionPost", "StockPost", "InvoicePost", "SopPost", "PopPost"}

        Friend ReadOnly Engine As SdoEngine
        Private folder As String
        Private ReadOnly tables As New Dictionary(Of String, SdoTable)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(e As SdoEngine)
            Engine = e
        End Sub

        ''' <summary>
        ''' Opens the company folder. A company with users has users.txt in its folder, one "name TAB password" a line:
        ''' then only a user and password listed there open it. Without that file user and password are not checked.
        ''' </summary>
        Public Function Connect(path As String, Optional user As String = "", Optional password As String = "", Optional name As String = "") As Boolean
            Disconnect()
            If Not SdoEngine.IsCompanyFolder(path) Then Return Fail("No company data found in '" & path & "'.")
            Dim users = IO.Path.Combine(path, "users.txt")
            If File.Exists(users) AndAlso Not File.ReadAllLines(users).Contains(user & vbTab & password) Then Return Fail("Invalid user name or password.")
            folder = IO.Path.GetFullPath(path)
            Engine.LastError.Text = ""
            Return True
        End Function

        Public Sub Disconnect()
            folder = Nothing
            tables.Clear()
        End Sub

        Public Function CreateObject(objectName As String) As Object
            Need()
            Dim kind = PostKinds.FirstOrDefault(Function(k) k.Equals(objectName, StringComparison.OrdinalIgnoreCase))
            If kind IsNot Nothing Then Return New SdoPost(Me, kind)
            Dim t = If(objectName.Equals("BankData", StringComparison.OrdinalIgnoreCase), "BankRecord",
                       RecordTables.FirstOrDefault(Function(k) k.Equals(objectName, StringComparison.OrdinalIgnoreCase)))
            If t Is Nothing Then Throw New ArgumentException("Unknown data object '" & objectName & "'.")
            Dim r As SdoRecord
            Select Case t
                Case "SalesDeliveryRecord" : r = New SageDataObject280.SalesDeliveryRecord
                Case "PurchaseDeliveryRecord" : r = New SageDataObject280.PurchaseDeliveryRecord
                Case Else : r = New SdoRecord
            End Select
            r.Init(Me, t)
            Return r
        End Function

        Public Function CreateProject() As SdoProject
            Return New SdoProject(Me, Nothing)
        End Function
        Public Function CreateProjects() As List(Of Object)
            Return Table("Project").Rows.Select(Function(r) CObj(New SdoProject(Me, r))).ToList()
        End Function
        Public Function CreateProjectStatus() As SdoItem
            Return New SdoItem(Me, "ProjectStatus", "REFERENCE", Nothing)
        End Function
        Public Function CreateProjectStatuses() As List(Of Object)
            Return Items("ProjectStatus", "REFERENCE")
        End Function
        Public Function CreateProjectCostCode() As SdoItem
            Return New SdoItem(Me, "ProjectCostCode", "REFERENCE", Nothing)
        End Function
        Public Function CreateProjectCostCodes() As List(Of Object)
            Return Items("ProjectCostCode", "REFERENCE")
        End Function
        Public Function CreateProjectResource() As SdoItem
            Return New SdoItem(Me, "ProjectResource", "REFERENCE", Nothing)
        End Function
        Public Function CreateProjectResources() As List(Of Object)
            Return Items("ProjectResource", "REFERENCE")
        End Function
        Public Function CreateCountry() As SdoItem
            Return New SdoItem(Me, "CountryCodeData", "COUNTRY_CODE", Nothing)
        End Function
        Public Function CreateCharityFund() As SdoItem
            Return New SdoItem(Me, "CharityFund", "#", Nothing)
        End Function
        Public Function CreateDisputedReason() As SdoItem
            Return New SdoItem(Me, "DisputedReason", "#", Nothing)
        End Function

        Private Function Items(t As String, key As String) As List(Of Object)
            Return Table(t).Rows.Select(Function(r) CObj(New SdoItem(Me, t, key, r))).ToList()
        End Function

        Friend Function Table(t As String) As SdoTable
            Need()
            Dim tb As SdoTable = Nothing
            If Not tables.TryGetValue(t, tb) Then
                tb = New SdoTable(t, folder)
                tables(t) = tb
            End If
            tb.Refresh()
            Return tb
        End Function

        Friend Function Fail(text As String) As Boolean
            Engine.LastError.Text = text
            Return False
        End Function

        Private Sub Need()
            If folder Is Nothing Then Throw New InvalidOperationException("The workspace is not connected to a company.")
        End Sub
    End Class

End Namespace

Namespace SageDataObject270
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
End Namespace
Namespace SageDataObject280
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
    Public Class SalesDeliveryRecord
        Inherits SageDataObjectStandIn.SdoRecord
    End Class
    Public Class PurchaseDeliveryRecord
        Inherits SageDataObjectStandIn.SdoRecord
    End Class
End Namespace
Namespace SageDataObject290
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
End Namespace
Namespace SageDataObject300
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
End Namespace
Namespace SageDataObject310
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
End Namespace
Namespace SageDataObject320
    Public Class SDOEngine
        Inherits SageDataObjectStandIn.SdoEngine
    End Class
End Namespace
