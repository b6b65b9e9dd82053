''' <summary>
''' Wraps the job (project) records of the workspace object passed to the constructor, and owns four
''' lookup helpers for job statuses, cost types, cost codes and resources that all share that same
''' workspace. A single job is read by creating a project object from the workspace and calling Load
''' with its code. GetRecord copies a few fields into the public rec, while GetFieldByName and
''' SetFieldByName map field names onto project properties for generic readers and writers. JobList
''' is a cache of reference and name, filled lazily and used by SearchForTyedSoFar. ResetAllCache
''' empties it along with the four helpers' caches, so the next lookup rereads everything from the
''' workspace.
''' </summary>
Public Class SageLine50job

    ''' <summary>
    ''' Workspace handle given to the constructor. Every project object and project collection in
    ''' this class is created through it.
    ''' </summary>
    Dim ows As Object
    ''' <summary>
    ''' Filled by GetRecord only. Fields that GetRecord does not set keep whatever value they
    ''' already had, and a failed load leaves the record untouched.
    ''' </summary>
    Public rec As New SageLine50JobRec
    Public jobStatus As SageLine50jobStatus
    Public costtype As SageLine50costtype
    Public costCodes As SageLine50costcodes
    Public resources As SageLine50resources

    Public Class SageLine50jobDef
        Public MODSW_CostingEnabled As Boolean = False
    End Class
    Public defaults As New SageLine50jobDef


    ''' <summary>
    ''' The same workspace goes to all four helpers, so their lookups read the same data as the job
    ''' methods.
    ''' </summary>
    Public Sub New(ByRef w As Object)
        ows = w
        jobStatus = New SageLine50jobStatus(w)
        costtype = New SageLine50costtype(w)
        costCodes = New SageLine50costcodes(w)
        resources = New SageLine50resources(w)
    End Sub

    ''' <summary>
    ''' Clearing JobList makes the next LoadJobsIfNeedBe reread all jobs. SearchForTyedSoFar calls
    ''' this when the user asks for a refresh.
    ''' </summary>
    Public Sub ResetAllCache()
        JobList.Clear()
        jobStatus.ResetAllCache()
        costtype.ResetAllCache()
        costCodes.ResetAllCache()
        resources.ResetAllCache()
    End Sub

    Public Class SageLine50jobSearchRec
        Public Reference As String = ""
        Public Name As String = ""
    End Class
    ''' <summary>
    ''' Keyed by job Reference. An empty dictionary is treated as "not loaded yet", so if there are
    ''' no jobs at all, each search reads the collection again.
    ''' </summary>
    Public JobList As New Dictionary(Of String, SageLine50jobSearchRec)


    Public Class SageLine50JobRec
        Public Reference As String = ""
        Public Name As String = ""
        Public Description As String = ""
        Public ProjectID As Long = 0
        Public Country As String = ""
        Public Customer As String = ""
        Public Status As String = ""

        ''' <summary>
        ''' Reference and Name share the first line, for example "Reference:J001, Fit-out". Each
        ''' other field gets a labelled line of its own ending in vbCrLf.
        ''' </summary>
        Public Function RecordToText() As String
            Dim ret As String = "Reference:" & Reference & ", " & Name & vbCrLf
            ret &= "Description:" & Description & vbCrLf
            ret &= "ProjectID:" & ProjectID & vbCrLf
            ret &= "Country:" & Country & vbCrLf
            ret &= "Customer:" & Customer & vbCrLf
            ret &= "Status:" & Status & vbCrLf
            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Only Code is checked for emptiness; Code2 is optional and, when blank, only one record is
    ''' dumped. Any existing DumpLogFile is deleted first, so the file holds only this comparison.
    ''' </summary>
    Public Function GetRecordAndDumpToFile(ByVal Code As String, ByVal Code2 As String, ByVal FilterCommaList As String, ByVal ShowDiffOnly As Boolean, ByVal PadOutForTextPad As Boolean) As Boolean
        Dim ret As Boolean = False

        Dim compare As New ComparisonClass
        compare.ShowDiffOnly = ShowDiffOnly
        compare.PadOutForTextPad = PadOutForTextPad
        compare.AddFilters(FilterCommaList)

        If Code = "" Then
            MsgBox("Both codes must be entered")
        Else
            If My.Computer.FileSystem.FileExists(DumpLogFile) Then
                My.Computer.FileSystem.DeleteFile(DumpLogFile)
            End If
            ' The first code fills the full rows with field metadata. The second code only adds
            ' values against the same field names, which puts the two jobs side by side.
            GetRecordAndDumpToFilebyCode(compare, Code, 1)
            If Code2 <> "" Then
                GetRecordAndDumpToFilebyCode(compare, Code2, 2)
            End If
            compare.dumpToFile(DumpLogFile)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' If Load fails, nothing is added for this code, so the dump holds only the other record, or
    ''' just the filters and no rows.
    ''' </summary>
    Private Sub GetRecordAndDumpToFilebyCode(ByVal compare As ComparisonClass, ByVal Code As String, ByVal No As Long)
        Dim oProject As Object          'Create object with sage, if get rec then return object/array
        oProject = ows.CreateProject
        If oProject.Load(Code) Then
            If No = 1 Then
                ' The "_Heading" row supplies column captions. Its first pass labels the metadata
                ' columns, and the second pass puts the second code in its column.
                compare.AddItem1("_Heading", "FieldName", Code, "LineNo", "length", "type", "a CODE read")
            Else
                compare.AddItem2("_Heading", Code)
            End If

            ' Walks the project's own field collection rather than the fixed name list in
            ' GetFieldByName, so every field the object exposes is dumped.
            For Each oField In oProject.Fields
                If No = 1 Then
                    compare.AddItem1(oField.Name, oField.Name, oField.Value, 0, oField.Length, oField.Type, oField.Description)
                Else
                    compare.AddItem2(oField.Name, oField.Value)
                End If
            Next
        End If
        oProject = Nothing
    End Sub

    ''' <summary>
    ''' True only when a non-empty code loads as a project. DataErrorText is not assigned here, so
    ''' the caller's text is left as it was.
    ''' </summary>
    Public Function validate(ByVal JobCode As String, ByRef DataErrorText As String) As Boolean
        Dim ret As Boolean = False
        If JobCode = "" Then
            Return ret
        End If
        Dim oProject As Object          'Create object with sage, if get rec then return object/array
        oProject = ows.CreateProject
        If oProject.Load(JobCode) Then
            ret = True
        End If
        oProject = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Returns False without touching rec for an empty or unknown code. On success, only ProjectID,
    ''' Description, Reference and Name are refreshed.
    ''' </summary>
    Public Function GetRecord(ByVal JobCode As String) As Boolean
        Dim ret As Boolean = False
        If JobCode = "" Then Return ret
        Dim oProject As Object          'Create object with sage, if get rec then return object/array
        oProject = ows.CreateProject
        If oProject.Load(JobCode) Then
            With rec
                ' Trim turns the value into a string. Assigning it to the Long field converts it
                ' back, so a non-numeric ID would raise an error here.
                .ProjectID = Trim(oProject.ProjectID)
                .Description = Trim(oProject.Description)
                .Reference = Trim(oProject.Reference)
                .Name = Trim(oProject.Name)
            End With
            ret = True
        End If
        oProject = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' "#INVALID" is returned both for an empty code and for a code that does not load, so callers
    ''' test for that text rather than an empty string.
    ''' </summary>
    Public Function GetName(ByVal Code As String) As String
        Dim ret As String = "#INVALID"
        If Code = "" Then Return ret
        Dim oProject As Object          'Create object with sage, if get rec then return object/array
        oProject = ows.CreateProject
        If oProject.Load(Code) Then
            With rec
                ret = Trim(oProject.Name)
            End With
        End If
        oProject = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Returns Nothing for an unrecognised field name. Numeric fields come back as Long or Double,
    ''' and text fields as the object's raw value.
    ''' </summary>
    Public Function GetFieldByName(ByVal oProject As Object, ByVal FieldName As String, ByRef alreadyLookedUpConversionList As Boolean) As Object
        Dim ret As Object = Nothing
        Select Case FieldName
            Case "ProjectID" : ret = CLng(oProject.ProjectID)
            Case "Reference" : ret = oProject.Reference
            Case "Name" : ret = oProject.Name
            Case "Description" : ret = oProject.Description
            ' A date whose year is 1899 is returned as "" instead of a date. The same rule is used
            ' for EndDate, LastBilledDate and LastCostDate.
            Case "StartDate" : ret = CDate(oProject.StartDate) : If Year(ret) = 1899 Then ret = ""
            Case "EndDate" : ret = CDate(oProject.EndDate) : If Year(ret) = 1899 Then ret = ""
            Case "OrderNumber" : ret = oProject.OrderNumber
            Case "Contact" : ret = oProject.Contact
            Case "Address1" : ret = oProject.Address1
            Case "Address2" : ret = oProject.Address2
            Case "Address3" : ret = oProject.Address3
            Case "Address4" : ret = oProject.Address4
            Case "Address5" : ret = oProject.Address5
            Case "Telehpone" : ret = oProject.Telehpone
            Case "Fax" : ret = oProject.Fax
            Case "EMail" : ret = oProject.EMail
            Case "LastBilledDate" : ret = CDate(oProject.LastBilledDate) : If Year(ret) = 1899 Then ret = ""
            Case "TotalBilled" : ret = CDbl(oProject.TotalBilled)
            Case "BilledNet" : ret = CDbl(oProject.BilledNet)
            Case "BilledVAT" : ret = CDbl(oProject.BilledVAT)
            Case "ProfitToDate" : ret = CDbl(oProject.ProfitToDate)
            Case "PriceQuoted" : ret = CDbl(oProject.PriceQuoted)
            Case "OutstandingToBill" : ret = CDbl(oProject.OutstandingToBill)
            Case "Analysis1" : ret = oProject.Analysis1
            Case "Analysis2" : ret = oProject.Analysis2
            Case "Analysis3" : ret = oProject.Analysis3
            Case "TotalBudget" : ret = CDbl(oProject.TotalBudget)
            Case "Variance" : ret = CDbl(oProject.Variance)
            Case "LastCostDate" : ret = CDate(oProject.LastCostDate) : If Year(ret) = 1899 Then ret = ""
            Case "TotalCost" : ret = CDbl(oProject.TotalCost)
            Case "CommittedCost" : ret = CDbl(oProject.CommittedCost)

            ' The three linked fields return "code, name" text built here.
            ' alreadyLookedUpConversionList is set to True to tell the caller that this text
            ' already includes the name.
            Case "Status"
                Dim oS = oProject.Status
                ret = oS.Reference & ", " & oS.Name
                alreadyLookedUpConversionList = True

            Case "Customer"
                Dim o = oProject.Customer
                ret = o.Reference
                ' A customer with no reference yields "" with no name lookup. Otherwise, for
                ' example, "C01" becomes "C01, " followed by the name from acc.customer.GetName.
                If ret <> "" Then
                    ret = ret & ", " & acc.customer.GetName(o.Reference)
                End If
                alreadyLookedUpConversionList = True

            Case "Country"
                Dim o = oProject.Country
                ret = o.Code & ", " & o.Name
                alreadyLookedUpConversionList = True
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Returns False for an unknown field name or when a conversion or property assignment throws.
    ''' A linked field whose code cannot be resolved is left unchanged and still returns True.
    ''' </summary>
    Public Function SetFieldByName(ByVal oProject As Object, ByVal FieldName As String, ByVal value As Object) As Boolean
        Dim ret As Boolean = True
        Try
            Select Case FieldName
                Case "ProjectID" : oProject.ProjectID = CStr(value)
                Case "Reference" : oProject.Reference = CStr(value)
                Case "Name" : oProject.Name = CStr(value)
                Case "Description" : oProject.Description = CStr(value)
                Case "StartDate" : oProject.StartDate = CDate(value)
                Case "EndDate" : oProject.EndDate = CDate(value)
                Case "OrderNumber" : oProject.OrderNumber = CStr(value)
                Case "Contact" : oProject.Contact = CStr(value)
                Case "Address1" : oProject.Address1 = CStr(value)
                Case "Address2" : oProject.Address2 = CStr(value)
                Case "Address3" : oProject.Address3 = CStr(value)
                Case "Address4" : oProject.Address4 = CStr(value)
                Case "Address5" : oProject.Address5 = CStr(value)
                Case "Telehpone" : oProject.Telehpone = CStr(value)
                Case "Fax" : oProject.Fax = CStr(value)
                Case "EMail" : oProject.EMail = CStr(value)
                Case "LastBilledDate" : oProject.LastBilledDate = CDate(value)
                Case "TotalBilled" : oProject.TotalBilled = CDbl(value)
                Case "BilledNet" : oProject.BilledNet = CDbl(value)
                Case "BilledVAT" : oProject.BilledVAT = CDbl(value)
                Case "ProfitToDate" : oProject.ProfitToDate = CDbl(value)
                Case "PriceQuoted" : oProject.PriceQuoted = CDbl(value)
                Case "OutstandingToBill" : oProject.OutstandingToBill = CDbl(value)
                Case "Analysis1" : oProject.Analysis1 = CStr(value)
                Case "Analysis2" : oProject.Analysis2 = CStr(value)
                Case "Analysis3" : oProject.Analysis3 = CStr(value)
                Case "TotalBudget" : oProject.TotalBudget = CDbl(value)
                Case "Variance" : oProject.Variance = CDbl(value)
                Case "LastCostDate" : oProject.LastCostDate = CDate(value)
                Case "TotalCost" : oProject.TotalCost = CDbl(value)
                Case "CommittedCost" : oProject.CommittedCost = CDbl(value)

                Case "Status"
                    ' jobStatus.getObj returns Nothing for a blank or unknown status code. The
                    ' assignment is skipped in that case rather than clearing the status.
                    Dim o = jobStatus.getObj(value)
                    If Not IsNothing(o) Then
                        oProject.Status = o
                    End If

                Case "Customer"
                    ' Customer and Country are resolved through the acc helpers, so the value must
                    ' be a code those helpers can load.
                    Dim o = acc.customer.getObj(value)
                    If Not IsNothing(o) Then
                        oProject.Customer = o
                    End If

                Case "Country"
                    Dim o = acc.country.getObj(value)
                    If Not IsNothing(o) Then
                        oProject.Country = o
                    End If

                Case Else
                    ret = False
            End Select
        Catch ex As Exception
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Reads every job once into JobList. A later call returns straight away until ResetAllCache
    ''' empties the dictionary.
    ''' </summary>
    Private Sub LoadJobsIfNeedBe()
        If JobList.Count > 0 Then
            Return
        End If

        Dim itms As Object = ows.CreateProjects
        Dim oItem As Object = ows.CreateProject

        For Each oItem In itms
            Dim rec As New SageLine50jobSearchRec
            With rec
                .Name = oItem.Name
                .Reference = oItem.Reference
            End With
            ' Dictionary.Add throws if two jobs return the same Reference.
            JobList.Add(oItem.Reference, rec)
        Next

    End Sub

    Public Class SageLine50jobStatus
        Inherits SageLine50_CommonSearch

        Sub New(ByRef w As Object)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Returns the loaded status object itself, or Nothing for an empty or unknown code.
        ''' SetFieldByName relies on this to assign a job's Status.
        ''' </summary>
        Public Function getObj(ByVal StatusCode As String) As Object
            Dim ret As Object = Nothing
            If StatusCode = "" Then
                Return ret
            End If

            Dim oObj As Object          'Create object with sage, if get rec then return object/array
            oObj = ows.CreateProjectStatus
            If oObj.Load(StatusCode) Then
                ret = oObj
            End If
            oObj = Nothing
            Return ret
        End Function

        ''' <summary>
        ''' listRead guards the load, so the status collection is read only once until the cache is
        ''' reset. Statuses with an empty name are left out of recList.
        ''' </summary>
        Public Overrides Sub LoadRecsIfNeedBe()
            If listRead Then Return

            Dim status As Object = ows.CreateProjectStatus
            Dim statuses As Object = ows.CreateProjectStatuses
            Dim acDesc As String = ""
            Dim i As Long = 1
            Dim acRef As String = ""

            For Each status In statuses
                acRef = status.Reference : acDesc = status.Name
                If acDesc <> "" Then
                    recList.Add(acRef, acDesc)
                End If
            Next

            listRead = True

        End Sub
    End Class


    Public Class SageLine50costcodes
        Inherits SageLine50_CommonSearch

        Sub New(ByRef w As Object)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Same once-only pattern as the status list, but each entry's text comes from the cost
        ''' code's Description rather than a Name.
        ''' </summary>
        Public Overrides Sub LoadRecsIfNeedBe()
            If listRead Then Return

            Dim costCode As Object = ows.CreateProjectCostCode
            Dim costCodes As Object = ows.CreateProjectCostCodes
            Dim acDesc As String = ""
            Dim i As Long = 1
            Dim acRef As String = ""

            For Each costCode In costCodes
                acRef = costCode.Reference : acDesc = costCode.Description
                If acDesc <> "" Then
                    recList.Add(acRef, acDesc)
                End If
            Next

            listRead = True
        End Sub
    End Class

    Public Class SageLine50costtype
        Inherits SageLine50_CommonSearch

        Sub New(ByRef w As Object)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Reads the resource collection and lists each entry's Reference with its Name. Entries
        ''' whose name is blank are skipped.
        ''' </summary>
        Public Overrides Sub LoadRecsIfNeedBe()
            If listRead Then Return

            Dim resource As Object = ows.CreateProjectResource
            Dim resources As Object = ows.CreateProjectResources
            Dim acDesc As String = ""
            Dim i As Long = 1
            Dim acRef As String = ""

            For Each resource In resources
                acRef = resource.Reference : acDesc = resource.Name
                If acDesc <> "" Then
                    recList.Add(acRef, acDesc)
                End If
            Next

            listRead = True
        End Sub
    End Class


    Public Class SageLine50resources
        Inherits SageLine50_CommonSearch

        Sub New(ByRef w As Object)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Loads resources once per cache lifetime, keyed by Reference with Name as the text. Blank
        ''' names are skipped.
        ''' </summary>
        Public Overrides Sub LoadRecsIfNeedBe()
            If listRead Then Return

            Dim resource As Object = ows.CreateProjectResource
            Dim resources As Object = ows.CreateProjectResources
            Dim acDesc As String = ""
            Dim i As Long = 1
            Dim acRef As String = ""

            For Each resource In resources
                acRef = resource.Reference : acDesc = resource.Name
                If acDesc <> "" Then
                    recList.Add(acRef, acDesc)
                End If
            Next

            listRead = True
        End Sub
    End Class


    ''' <summary>
    ''' Returns a job code, optionally followed by ", name". It returns "" when nothing matches,
    ''' when the dialog is cancelled, or when the text is empty and IncludeAll is off. A single
    ''' match is returned at once, without showing the list.
    ''' </summary>
    Public Function SearchForTyedSoFar(ByVal LookupInFilterRow As Boolean, ByVal TyedSoFar As String, ByVal WindowTitle As String, Optional ByVal andReturnCommaName As Boolean = False) As String
        Dim ret As String = ""

        Dim IncludeAll As Boolean = False
        Dim lookupByNameToo As Boolean = False
        ' settings fills in IncludeAll and lookupByNameToo from the typed text. Both must be known
        ' before the empty-text check below.
        settings.ShouldDoAFullNameSearch(TyedSoFar, IncludeAll, lookupByNameToo)

        ' Empty text goes on only when IncludeAll is set. Left(key, 0) is then "" for
        ' every key, so every job is listed.
        If TyedSoFar = "" And IncludeAll = False Then
            Return ""
        End If

' Target of the refresh loop. After ResetAllCache the jobs are reloaded and a new dialog is built
' from scratch.
Again:
        LoadJobsIfNeedBe()

        Dim iList As New frmDisplayList2Col
        iList.ListViewBox.Items.Clear()
        Dim itm As ListViewItem
        Dim acCode As String = ""
        Dim acDesc As String = ""
        Dim FoundCount As Long = 0
        Dim firstCode As String = ""

        Dim lenTy As Integer = Len(TyedSoFar)
        ' Keys are compared by prefix against the upper-cased text. For example, "ab" becomes "AB"
        ' and matches the key "AB123" because Left("AB123", 2) = "AB".
        Dim TyedSoFarUc As String = UCase(TyedSoFar)

        For Each kvp As KeyValuePair(Of String, SageLine50jobSearchRec) In JobList
            Dim acCode2 As String = ""
            acDesc = kvp.Value.Name
            Dim match As Boolean = False
            If lookupByNameToo Then
                ' With name search on, a job also matches when the typed text appears anywhere in
                ' its name. CompareMethod.Text makes this part ignore case.
                If Left(kvp.Key, lenTy) = TyedSoFarUc Or InStr(acDesc, TyedSoFarUc, CompareMethod.Text) > 0 Then
                    match = True
                End If
            Else
                If Left(kvp.Key, lenTy) = TyedSoFarUc Then
                    match = True
                End If
            End If

            If match Then
                If FoundCount = 0 Then firstCode = kvp.Key
                itm = New ListViewItem
                itm.Text = kvp.Key
                itm.SubItems.Add(acDesc)
                ' The first match is preselected, so accepting the dialog straight away returns
                ' the first listed job.
                If FoundCount = 0 Then itm.Selected = True
                iList.ListViewBox.Items.Add(itm)
                FoundCount = FoundCount + 1
            End If

        Next

        If FoundCount = 1 Then
            If andReturnCommaName Then
                ' GetName loads the job a second time to get its name, rather than using the name
                ' already held in JobList.
                ret = firstCode & ", " & GetName(firstCode)
            Else
                ret = firstCode
            End If
        ElseIf FoundCount > 0 Then

            iList.Text = WindowTitle
            iList.enableRefresh()
            Dim u As DialogResult = iList.ShowDialog
            ' A refresh request clears every cache and jumps back to Again. The dialog is shown
            ' again with freshly read jobs and the same typed text.
            If iList.retRefresh Then
                ResetAllCache()
                GoTo Again
            End If

            ' ret_Code is used only when the dialog reports OK. Any other close leaves ret as "".
            If iList.retOk Then
                ret = iList.ret_Code
                If andReturnCommaName Then
                    ret = ret & ", " & GetName(ret)
                End If
            End If

        End If
        iList = Nothing

        Return ret
    End Function

End Class
