' Plain stand-in for the desktop accounts' data objects (SDO): project model and small code lists (status, cost code, resource, country, fund, dispute reason).
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection

Namespace SageDataObjectStandIn

    ''' <summary>A project, stored in Project.txt keyed by Reference; ProjectID is its record number.</summary>
    Public Class SdoProject
        Public ProjectID As Long
        Public Reference As String = "", Name As String = "", Description As String = "", OrderNumber As String = "", Contact As String = ""
        Public Address1 As String = "", Address2 As String = "", Address3 As String = "", Address4 As String = "", Address5 As String = ""
        Public Telehpone As String = "", Fax As String = "", EMail As String = ""
        Public Analysis1 As String = "", Analysis2 As String = "", Analysis3 As String = ""
        Public StartDate As Date = #12/30/1899#, EndDate As Date = #12/30/1899#, LastBilledDate As Date = #12/30/1899#, LastCostDate As Date = #12/30/1899#
        Public TotalBilled As Double, BilledNet As Double, BilledVAT As Double, ProfitToDate As Double, PriceQuoted As Double
        Public OutstandingToBill As Double, TotalBudget As Double, Variance As Double, TotalCost As Double, CommittedCost As Double
        Public Status As Object, Customer As Object, Country As Object
        Private ReadOnly ws As SdoWorkspace

        Friend Sub New(w As SdoWorkspace, r As SdoRow)
            ws = w
            Fill(r)
        End Sub

        Private Shared Function Plain() As IEnumerable(Of FieldInfo)
            Return GetType(SdoProject).GetFields().Where(Function(f) f.FieldType IsNot GetType(Object))
        End Function

        Public Function Load(code As Object) As Boolean
            Dim r = ws.Table("Project").FindRow("Reference", code)
            If r Is Nothing Then Return False
            Fill(r)
            Return True
        End Function

        Public Function Update() As Boolean
            Dim t = ws.Table("Project")
            Dim r = If(t.ByRecNo(CInt(ProjectID)), t.FindRow("Reference", Reference))
            If r Is Nothing Then r = t.NewRow() : ProjectID = r.RecNo
            For Each f In Plain() : r.Data(f.Name) = f.GetValue(Me) : Next
            r.Data("STATUS_REF") = SdoPost.RefOf(Status) : r.Data("CUSTOMER_REF") = SdoPost.RefOf(Customer)
            r.Data("COUNTRY_CODE") = If(TypeOf Country Is SdoItem, DirectCast(Country, SdoItem).Code, SdoTable.S(Country))
            t.Save()
            Return True
        End Function

        ''' <summary>A snapshot of the plain members, for For Each with Name, Value, Length, Type, Description.</summary>
        Public ReadOnly Property Fields As SdoFields
            Get
                Dim fs As New SdoFields
                For Each f In Plain() : fs.Data(f.Name) = f.GetValue(Me) : Next
                Return fs
            End Get
        End Property

        Private Sub Fill(r As SdoRow)
            Status = New SdoItem(ws, "ProjectStatus", "REFERENCE", Nothing)
            Customer = New SdoItem(ws, "SalesRecord", "ACCOUNT_REF", Nothing)
            Country = New SdoItem(ws, "CountryCodeData", "COUNTRY_CODE", Nothing)
            If r Is Nothing Then Return
            For Each f In Plain()
                If r.V(f.Name) IsNot Nothing Then f.SetValue(Me, Convert.ChangeType(r.V(f.Name), f.FieldType, SdoTable.Inv))
            Next
            ProjectID = r.RecNo
            If SdoTable.S(r.V("STATUS_REF")) <> "" Then Status.Load(r.V("STATUS_REF"))
            If SdoTable.S(r.V("CUSTOMER_REF")) <> "" AndAlso Not Customer.Load(r.V("CUSTOMER_REF")) Then Customer.Reference = SdoTable.S(r.V("CUSTOMER_REF"))
            If SdoTable.S(r.V("COUNTRY_CODE")) <> "" Then Country.Load(r.V("COUNTRY_CODE"))
        End Sub
    End Class

    ''' <summary>
    ''' A row of a small code table, loaded by key field (or by record number when the key is "#"):
    ''' ProjectStatus/ProjectCostCode/ProjectResource (REFERENCE, NAME, DESCRIPTION), CountryCodeData (COUNTRY_CODE, COUNTRY_NAME),
    ''' CharityFund (FUNDID, DESCRIPTION), DisputedReason (NAME; DisputeReasonID = record number unless stored).
    ''' </summary>
    Public Class SdoItem
        Public Reference As String = "", Name As String = "", Description As String = "", Code As String = ""
        Public FUNDID As Object = 0, DisputeReasonID As Object = 0
        Private ReadOnly ws As SdoWorkspace, tableName As String, keyField As String

        Friend Sub New(w As SdoWorkspace, t As String, key As String, r As SdoRow)
            ws = w : tableName = t : keyField = key
            If r IsNot Nothing Then Fill(r)
        End Sub

        Public Function Load(key As Object) As Boolean
            Dim t = ws.Table(tableName)
            Dim r = If(keyField = "#", t.ByRecNo(CInt(key)), t.FindRow(keyField, key))
            Fill(r)
            Return r IsNot Nothing
        End Function

        Private Sub Fill(r As SdoRow)
            If r Is Nothing Then r = New SdoRow
            Reference = SdoTable.S(If(r.V("REFERENCE"), r.V("ACCOUNT_REF")))
            Name = SdoTable.S(If(r.V("NAME"), r.V("COUNTRY_NAME")))
            Description = SdoTable.S(r.V("DESCRIPTION"))
            Code = SdoTable.S(If(r.V("CODE"), r.V("COUNTRY_CODE")))
            FUNDID = If(r.V("FUNDID"), r.RecNo)
            DisputeReasonID = If(r.V("DISPUTE_REASON_ID"), r.RecNo)
        End Sub
    End Class

End Namespace
