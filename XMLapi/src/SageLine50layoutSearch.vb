''' <summary>
''' Finds Sage report layout files (*.layout) in a Layouts folder beside the parent of the
''' configured data path. It reads each file's Name, ReportType and Description through the Sage
''' reporting engine's report information service. GetName, RecordToText and SearchForTyedSoFar go
''' through LoadRecsIfNeedBe, which fills the shared recList cache once and keeps it until
''' ResetAllCache empties it. guessFormFromList and BrowseForm skip the cache and rescan the folder
''' on every call. Search results come back as the layout name, four spaces, a bar and the full file
''' path.
''' </summary>
Public Class SageLine50layoutSearch
    ''' <summary>
    ''' Cache of layout records keyed by layout Name, shared by every cached lookup; an empty
    ''' dictionary is what tells LoadRecsIfNeedBe to scan again.
    ''' </summary>
    Public recList As Dictionary(Of String, SageLine50layoutRec) = New Dictionary(Of String, SageLine50layoutRec)

    ''' <summary>
    ''' Attributes of one layout file; reportType holds the numeric ReportType that the searches
    ''' compare with the layoutFilterType filters.
    ''' </summary>
    Public Class SageLine50layoutRec
        Public Name As String = ""
        Public Desc As String = ""
        Public Path As String = ""
        Public reportType As Long = 0

        ''' <summary>
        ''' Builds label:value lines, each ended by CR LF, in the order Name, Desc, Path,
        ''' reportType.
        ''' </summary>
        Public Function RecordToText() As String
            Dim line As String = ""
            line &= "Name:" & Me.Name & " " & Me.Name & vbCrLf
            line &= "Desc:" & Me.Desc & vbCrLf
            line &= "Path:" & Me.Path & vbCrLf
            line &= "reportType:" & CStr(Me.reportType) & vbCrLf
            Return line
        End Function
    End Class

    Private Property ConvertStringToDouble(szReportType As String) As Long
        Get
            Return Me._convertStringToDouble
        End Get
        Set(value As Long)
            Me._convertStringToDouble = value
        End Set
    End Property

    Private _convertStringToDouble As Long

    ''' <summary>
    ''' Emptying the cache makes the next cached lookup rescan the Layouts folder, so layouts added
    ''' or changed on disk show up.
    ''' </summary>
    Public Sub ResetAllCache()
        Me.recList.Clear()
    End Sub

    ''' <summary>
    ''' Returns the cached record's Name for a layout-name key, or #INVALID when no layout with that
    ''' Name was loaded.
    ''' </summary>
    Public Function GetName(code As String) As String
        GetName = "#INVALID"
        'now ensure the local cache of records has been read
        Call LoadRecsIfNeedBe()
        If recList.ContainsKey(code) Then
            Dim rec As SageLine50layoutRec = recList(code)
            If Not IsNothing(rec) Then GetName = rec.Name
        End If
    End Function

    ''' <summary>
    ''' Returns the record's text block, or an empty string when the key is not in the cache.
    ''' </summary>
    Public Function RecordToText(code) As String
        RecordToText = ""
        'now ensure the local cache of records has been read
        Call LoadRecsIfNeedBe()
        If recList.ContainsKey(code) Then
            Dim rec As SageLine50layoutRec = recList(code)
            If Not IsNothing(rec) Then RecordToText = rec.RecordToText()
        End If
    End Function


    ''' <summary>
    ''' Scans only when the cache is empty; if the folder holds no layouts, the cache stays empty
    ''' and every later lookup scans again.
    ''' </summary>
    Private Sub LoadRecsIfNeedBe()
        If Me.recList.Count > 0 Then Exit Sub

        ' GetParentPath drops the last folder of the configured path, so the folder searched is a
        ' Layouts folder sitting beside that last folder.
        Dim filePath As String = My.Computer.FileSystem.GetParentPath(Globals.acc.sysSettings.PATH) & "\Layouts"
        Dim searchPattern As String = "*.layout"
        Dim reportingEngineHost As Sage.Reporting.Engine.Integration.IReportingEngineHost
        reportingEngineHost = New MyHost()
        Dim reportingEngine As New Sage.Reporting.Engine.Integration.ReportingEngine()
        Dim reportingEngineSite As Sage.Reporting.Engine.Integration.IReportingEngineSite
        ' The report information service is taken from this engine site and then used for every
        ' file in the loop.
        reportingEngineSite = reportingEngine.CreateInstance(reportingEngineHost)
        Dim reportInfoService As Sage.Reporting.Engine.Integration.IReportInformationService = _
            DirectCast(reportingEngineSite.GetService(Sage.Reporting.Engine.Integration.ServiceIdentifiers.ReportInformation), Sage.Reporting.Engine.Integration.IReportInformationService)
        ' AllDirectories also takes in layouts in subfolders of Layouts.
        For Each filer In System.IO.Directory.GetFiles(filePath, searchPattern, System.IO.SearchOption.AllDirectories)
            Dim layoutInfo1 As Sage.Reporting.Engine.Integration.IReportInformation = reportInfoService.GetInformation(filer)
            Dim Name As String = layoutInfo1.GetAttribute("Name").ToString()
            Dim reportType As String = layoutInfo1.GetAttribute("ReportType").ToString()
            Dim Description As String = layoutInfo1.GetAttribute("Description").ToString()

            Dim recy As New SageLine50layoutRec
            With recy
                .Name = Name
                .Path = filer
                .Desc = Description
                ' Val reads only the leading number of the attribute text and gives 0 when the
                ' text does not start with one, so such a layout matches only a filter whose value
                ' is 0.
                .reportType = Val(reportType)
            End With
            ' Records are keyed by layout Name. Of files sharing a Name, the first found is kept.
            If Not recList.ContainsKey(Name) Then recList.Add(Name, recy)
        Next
    End Sub

    ''' <summary>
    ''' Searches cached layouts of the given report type by the text typed so far and returns Name,
    ''' four spaces, a bar and the path, or an empty string when nothing is chosen.
    ''' </summary>
    Function SearchForTyedSoFar(TyedSoFar As String, printType As SageLine50Print.layoutFilterType, windowTitle As String) As String
        'returns Name + | + fullPath
        SearchForTyedSoFar = ""

        Dim fullSearchOnAllFields As Boolean = False
        Dim DoNameSearch As Boolean = False
        Globals.settings.ShouldDoAFullNameSearch(TyedSoFar, fullSearchOnAllFields, DoNameSearch) '--this will manipulate the @TyedSoFar

        ' With nothing typed and no full search there is nothing to filter on, so neither the scan
        ' nor the dialog happens.
        If TyedSoFar = "" And fullSearchOnAllFields = False Then Exit Function

        'now ensure the local cache of records has been read
        Call LoadRecsIfNeedBe()

        Dim listBoxForm As New frmDisplayList2Col
        listBoxForm.ListViewBox.Items.Clear()
        Dim lastName As String = ""
        Dim firstHit As String = ""
        Dim iHits As Long = 0
        Dim Tlen = Len(TyedSoFar)
        ' Both sides are upper-cased and compared as text, so the match ignores case: typing inv
        ' matches a layout named Sales Invoice.
        Dim UcaseStringSearchedFor As String = UCase(TyedSoFar)
        For Each kvpair As KeyValuePair(Of String, SageLine50layoutRec) In recList
            Dim filer As String = ""
            lastName = kvpair.Value.Name
            Dim isValid As Boolean = False
            ' Layouts of another report type are skipped whatever their name.
            If kvpair.Value.reportType = printType Then
                If fullSearchOnAllFields Then
                    isValid = True
                Else
                    If InStr(UCase(lastName), UcaseStringSearchedFor, CompareMethod.Text) > 0 Then
                        isValid = True
                    End If
                End If
                If isValid Then
                    ' The first match is kept so that a single hit can be returned without showing
                    ' the list.
                    If iHits = 0 Then
                        firstHit = kvpair.Key & "    |" & kvpair.Value.Path
                    End If


                    Dim itmX As New ListViewItem
                    ' The first column shows the zero-based hit number, and the second holds the
                    ' same Name and path string that is returned; the first hit is preselected.
                    itmX.Text = CStr(iHits)
                    If iHits = 0 Then
                        itmX.Selected = True
                    End If
                    itmX.SubItems.Add(kvpair.Key & "    |" & kvpair.Value.Path)
                    listBoxForm.ListViewBox.Items.Add(itmX)
                    iHits += 1
                End If
            End If
        Next
        ' Exactly one match returns at once; two or more open the list for the user to pick from,
        ' and zero leaves the result empty.
        If iHits = 1 Then
            SearchForTyedSoFar = firstHit
        Else
            If iHits > 0 Then
                listBoxForm.Text = windowTitle
                Dim res = listBoxForm.ShowDialog()
                ' A cancelled dialog leaves the result empty; otherwise the form's ret_Desc is
                ' returned.
                If listBoxForm.retOk Then
                    SearchForTyedSoFar = listBoxForm.ret_Desc
                End If
            End If
        End If
        listBoxForm = Nothing

    End Function


    ''' <summary>
    ''' Returns the first layout, in file enumeration order, whose report type equals Filter and
    ''' whose Name contains filer1 and, when filer2 is not empty, also filer2, both compared without
    ''' regard to case; returns an empty string when none does. An empty filer1 matches any name,
    ''' because InStr finds an empty string at position 1.
    ''' </summary>
    Public Function guessFormFromList(filer1 As String, filer2 As String, Filter As SageLine50Print.layoutFilterType) As String
        guessFormFromList = ""

        Dim filePath As String = My.Computer.FileSystem.GetParentPath(Globals.acc.sysSettings.PATH) & "\Layouts"
        Dim searchPattern As String = "*.layout"
        Dim reportingEngineHost As Sage.Reporting.Engine.Integration.IReportingEngineHost
        reportingEngineHost = New MyHost()
        Dim reportingEngine As New Sage.Reporting.Engine.Integration.ReportingEngine()
        Dim reportingEngineSite As Sage.Reporting.Engine.Integration.IReportingEngineSite
        reportingEngineSite = reportingEngine.CreateInstance(reportingEngineHost)
        Dim reportInfoService As Sage.Reporting.Engine.Integration.IReportInformationService = _
            DirectCast(reportingEngineSite.GetService(Sage.Reporting.Engine.Integration.ServiceIdentifiers.ReportInformation), Sage.Reporting.Engine.Integration.IReportInformationService)
        For Each filer In System.IO.Directory.GetFiles(filePath, searchPattern, System.IO.SearchOption.AllDirectories)
            Dim layoutInfo1 As Sage.Reporting.Engine.Integration.IReportInformation = reportInfoService.GetInformation(filer)
            Dim Name As String = layoutInfo1.GetAttribute("Name").ToString()
            Dim reportType As String = layoutInfo1.GetAttribute("ReportType").ToString()
            Dim Description As String = layoutInfo1.GetAttribute("Description").ToString()

            ' Here the ReportType text is compared directly with the filter value, unlike the
            ' cached path, which first passes it through Val.
            If reportType = Filter Then
                If InStr(Name, filer1, CompareMethod.Text) > 0 Then
                    If filer2 <> "" Then
                        If InStr(Name, filer2, CompareMethod.Text) > 0 Then
                            guessFormFromList = Name & "    |" & filer
                            Exit For
                        End If
                    Else
                        guessFormFromList = Name & "    |" & filer
                        Exit For
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Fills listBox1 with one entry per layout as reportType|Name||path, with the third field left
    ''' empty; bothCustInvoice lists layouts of every type, and any other filter lists only those
    ''' whose ReportType equals it.
    ''' </summary>
    Public Sub BrowseForm(listBox1 As ListBox, Filter As SageLine50Print.layoutFilterType)
        ' Clearing first means each call replaces the earlier listing instead of adding to it.
        listBox1.Items.Clear()

        Dim filePath As String = My.Computer.FileSystem.GetParentPath(Globals.acc.sysSettings.PATH) & "\Layouts"
        Dim searchPattern As String = "*.layout"
        Dim reportingEngineHost As Sage.Reporting.Engine.Integration.IReportingEngineHost
        reportingEngineHost = New MyHost()
        Dim reportingEngine As New Sage.Reporting.Engine.Integration.ReportingEngine()
        Dim reportingEngineSite As Sage.Reporting.Engine.Integration.IReportingEngineSite
        reportingEngineSite = reportingEngine.CreateInstance(reportingEngineHost)
        Dim reportInfoService As Sage.Reporting.Engine.Integration.IReportInformationService = _
            DirectCast(reportingEngineSite.GetService(Sage.Reporting.Engine.Integration.ServiceIdentifiers.ReportInformation), Sage.Reporting.Engine.Integration.IReportInformationService)
        For Each filer In System.IO.Directory.GetFiles(filePath, searchPattern, System.IO.SearchOption.AllDirectories)

            Dim layoutInfo1 As Sage.Reporting.Engine.Integration.IReportInformation = reportInfoService.GetInformation(filer)
            Dim Name As String = layoutInfo1.GetAttribute("Name").ToString()
            Dim reportType As String = layoutInfo1.GetAttribute("ReportType").ToString()
            Dim Description As String = layoutInfo1.GetAttribute("Description").ToString()

            If Filter <> SageLine50Print.layoutFilterType.bothCustInvoice Then
                If reportType = Filter Then
                    listBox1.Items.Add(String.Format("{0}|{1}|{2}|{3}", reportType, Name, "", filer))
                End If
            Else
                listBox1.Items.Add(String.Format("{0}|{1}|{2}|{3}", reportType, Name, "", filer))
            End If
        Next

    End Sub
End Class
