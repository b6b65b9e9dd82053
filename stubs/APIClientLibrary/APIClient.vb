' Replacement for the online accounts' REST API client and its server: each company's data are
' JSON collections in a local folder (the APICLIENT_DATA_FOLDER setting, else APIData beside the
' program). v1/sites.json lists the sites; a company's collections sit in <SiteID>/<CompanyID>/.
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports SageID.PublicClient

Namespace APIClientLibrary

    Public Class APIClientException
        Inherits Exception
        Public ReadOnly StatusCode As Net.HttpStatusCode
        Public Sub New(code As Net.HttpStatusCode, message As String)
            MyBase.New(message)
            StatusCode = code
        End Sub
    End Class

    Public Class APIClient
        Public SiteID As String = ""
        Public CompanyID As String = ""
        Private ReadOnly provider As AuthenticationProvider
        ' Transactions that get a URN, and the ones that also show in sales_transaction_views.
        Private Shared ReadOnly urnCollections As String() = {"sales_invoices", "sales_credit_notes", "purchase_invoices", "purchase_credit_notes", "sales_receipts", "sales_payments"}

        Public Sub New(provider As AuthenticationProvider)
            Me.provider = provider
        End Sub

        Public Shared ReadOnly Property DataFolder As String
            Get
                Dim f As String = Environment.GetEnvironmentVariable("APICLIENT_DATA_FOLDER")
                If String.IsNullOrEmpty(f) Then f = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "APIData")
                Return f
            End Get
        End Property

        Public Function [Get](url As String) As String
            Dim query As String = ""
            Dim name As String = SplitUrl(url, query)
            Dim rows As JArray = Load(name)
            Dim args = ParseQuery(query)
            Dim result As New JArray
            For Each row As JObject In rows
                If args.ContainsKey("$filter") AndAlso Not Matches(row, args("$filter")) Then Continue For
                Dim r As JObject = row
                If args.ContainsKey("$expand") Then
                    r = CType(row.DeepClone, JObject)
                    For Each child As String In args("$expand").Split(","c)
                        Dim key As JToken = row(child & "_id")
                        If key Is Nothing Then Continue For
                        For Each c As JObject In Load(child & "s")
                            If c("id")?.ToString = key.ToString Then r(child) = c
                        Next
                    Next
                End If
                If args.ContainsKey("$select") Then
                    Dim s As New JObject
                    For Each f As String In args("$select").Split(","c)
                        If r(f.Trim) IsNot Nothing Then s(f.Trim) = r(f.Trim)
                    Next
                    r = s
                End If
                result.Add(r)
                If args.ContainsKey("$top") AndAlso result.Count >= CInt(args("$top")) Then Exit For
            Next
            Return result.ToString(Newtonsoft.Json.Formatting.None)
        End Function

        ''' <summary>Stores the record with a new id; transactions also get a URN, orders a document number.</summary>
        Public Function Post(url As String, json As String) As String
            Dim name As String = SplitUrl(url, "")
            Dim rec As JObject = ParseBody(json)
            Dim rows As JArray = Load(name)
            Dim id As Long = NextNumber(rows, "id")
            Dim saved As New JObject From {{"id", id}}
            If name = "sop_orders" OrElse name = "pop_orders" Then
                saved("document_no") = Format(NextNumber(rows, "document_no"), "0000000000")
                saved("document_date") = If(rec("document_date"), New JValue(Today))
            End If
            For Each p As JProperty In rec.Properties
                If saved(p.Name) Is Nothing Then saved(p.Name) = p.Value
            Next
            If name = "sales_allocations" Then
                saved("urn") = NextUrn()
                Append(name, rows, saved)
                Return New JArray(New JObject From {{"urn", saved("urn")}}).ToString
            End If
            If Array.IndexOf(urnCollections, name) >= 0 Then
                saved("urn") = NextUrn()
                Append(name, rows, saved)
                If name.StartsWith("sales_") Then
                    Dim views As JArray = Load("sales_transaction_views")
                    Append("sales_transaction_views", views, New JObject From {{"urn", saved("urn")}, {"posted_customer_transaction_id", NextNumber(views, "posted_customer_transaction_id")}, {"customer_id", If(rec("customer_id"), 0)}})
                End If
                Return saved("urn").ToString
            End If
            Append(name, rows, saved)
            Return saved.ToString
        End Function

        Public Function Put(url As String, json As String) As String
            Dim name As String = SplitUrl(url, "")
            Dim id As String = name.Substring(name.LastIndexOf("/"c) + 1)
            name = name.Substring(0, name.LastIndexOf("/"c))
            Dim rows As JArray = Load(name)
            For Each row As JObject In rows
                If row("id")?.ToString = id Then
                    row.Merge(ParseBody(json))
                    row("id") = CLng(id)
                    Save(name, rows)
                    Return row.ToString
                End If
            Next
            Throw New APIClientException(Net.HttpStatusCode.NotFound, "No " & name & " with id " & id)
        End Function

        ' "v1/customers?$filter=..." gives "customers" and the query.
        Private Function SplitUrl(url As String, ByRef query As String) As String
            Dim q As Integer = url.IndexOf("?"c)
            If q >= 0 Then
                query = url.Substring(q + 1)
                url = url.Substring(0, q)
            End If
            If url.StartsWith("v1/") Then url = url.Substring(3)
            Return url.Trim("/"c)
        End Function

        Private Function ParseQuery(query As String) As Dictionary(Of String, String)
            Dim args As New Dictionary(Of String, String)
            For Each part As String In query.Split("&"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 Then args(part.Substring(0, eq).Trim) = Uri.UnescapeDataString(part.Substring(eq + 1)).Trim
            Next
            Return args
        End Function

        Private Function ParseBody(json As String) As JObject
            Try
                Return JObject.Parse(json)
            Catch ex As Newtonsoft.Json.JsonException
                Throw New APIClientException(Net.HttpStatusCode.BadRequest, "Invalid JSON: " & ex.Message)
            End Try
        End Function

        ' $filter: "a eq 'x' and b eq 5", or "startswith(a, 'x') or contains(b, 'x')".
        Private Function Matches(row As JObject, filter As String) As Boolean
            Dim isOr As Boolean = filter.Contains(") or ")
            Dim clauses As String() = Text.RegularExpressions.Regex.Split(filter, If(isOr, "\)\s+or\s+", "\s+and\s+"))
            For Each c As String In clauses
                Dim ok As Boolean = Clause(row, c.Trim)
                If isOr AndAlso ok Then Return True
                If Not isOr AndAlso Not ok Then Return False
            Next
            Return Not isOr
        End Function

        Private Function Clause(row As JObject, c As String) As Boolean
            Dim m = Text.RegularExpressions.Regex.Match(c, "^(startswith|contains)\((\w+),\s*'((?:[^']|'')*)'\)?$")
            If m.Success Then
                Dim v As String = If(row(m.Groups(2).Value)?.ToString, "").ToUpperInvariant
                Dim arg As String = m.Groups(3).Value.Replace("''", "'").ToUpperInvariant
                Return If(m.Groups(1).Value = "startswith", v.StartsWith(arg), v.Contains(arg))
            End If
            m = Text.RegularExpressions.Regex.Match(c, "^(\w+)\s+eq\s+(?:'((?:[^']|'')*)'|(\S+))$")
            If Not m.Success Then Throw New APIClientException(Net.HttpStatusCode.BadRequest, "Unsupported filter: " & c)
            Dim value As String = If(m.Groups(2).Success, m.Groups(2).Value.Replace("''", "'"), m.Groups(3).Value)
            Dim field As JToken = row(m.Groups(1).Value)
            If field Is Nothing Then Return False
            If field.Type = JTokenType.Boolean Then Return CBool(field) = (value = "1" OrElse value.ToLower = "true")
            Return String.Equals(field.ToString, value, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function FileOf(name As String) As String
            If name = "sites" Then Return Path.Combine(DataFolder, "sites.json")
            If CompanyID = "" Then Throw New APIClientException(Net.HttpStatusCode.BadRequest, "No company selected for " & name)
            Return Path.Combine(DataFolder, SiteID, CompanyID, name & ".json")
        End Function

        Private Function Load(name As String) As JArray
            Dim f As String = FileOf(name)
            If Not File.Exists(f) Then
                If name = "sites" Then Throw New APIClientException(Net.HttpStatusCode.Unauthorized, "No sites in " & DataFolder)
                Return New JArray
            End If
            Return JArray.Parse(File.ReadAllText(f))
        End Function

        Private Sub Save(name As String, rows As JArray)
            Dim f As String = FileOf(name)
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            File.WriteAllText(f, rows.ToString)
        End Sub

        Private Sub Append(name As String, rows As JArray, rec As JObject)
            rows.Add(rec)
            Save(name, rows)
        End Sub

        Private Function NextNumber(rows As JArray, field As String) As Long
            Dim max As Long = 0
            For Each r As JObject In rows
                Dim v As Long
                If Long.TryParse(If(r(field)?.ToString, ""), v) AndAlso v > max Then max = v
            Next
            Return max + 1
        End Function

        Private Function NextUrn() As Long
            Dim counter As JArray = Load("urn_counter")
            Dim urn As Long = NextNumber(counter, "urn")
            Save("urn_counter", New JArray(New JObject From {{"urn", urn}}))
            Return urn
        End Function
    End Class
End Namespace
