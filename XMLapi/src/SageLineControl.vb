''' <summary>
''' Groups six cached code-to-name lookup lists behind one holder, which hands each of them the same
''' workspace object so callers can reach any list and clear every cache with one call. Each list
''' fills its dictionary lazily on the first validate, GetName, search or export call. It reads the
''' workspace records once and keeps them until ResetAllCache empties the dictionary and clears the
''' read flag. The search method lets the user pick from matching entries in a two-column dialog,
''' and a refresh there clears the cache and reloads before showing the list again. A separate
''' handler class keeps per-import and permanent sets of exception IDs that the user has chosen to
''' let through.
''' </summary>
Public Class SageLine50sundry
  Dim ows As Object '  OBJECT WORKSPACE OBJECT

  Public acccountStatus As SageLine50accountStatus
  Public department As SageLine50department
  Public disputeReasons As SageLine50disputeReasons
  Public assetCat As SageLine50assetcat
  Public courier As SageLine50courier
  Public charityFund As SageLine50charityFund
  Public Sub New(ByRef w As Object) 'set obect workspace
    ows = w
    ' All six lists receive the same workspace reference, so they read from the same source.
    acccountStatus = New SageLine50accountStatus(ows)
    department = New SageLine50department(ows)
    disputeReasons = New SageLine50disputeReasons(ows)
    assetCat = New SageLine50assetcat(ows)
    courier = New SageLine50courier(ows)
    charityFund = New SageLine50charityFund(ows)
  End Sub
  ''' <summary>
  ''' After this, the next lookup on any of the six lists re-reads its records from the workspace.
  ''' </summary>
  Public Sub ResetAllCache()
    acccountStatus.ResetAllCache()
    department.ResetAllCache()
    disputeReasons.ResetAllCache()
    assetCat.ResetAllCache()
    courier.ResetAllCache()
    charityFund.ResetAllCache()
  End Sub

  Public Class SageLine50charityFund
    Inherits SageLine50_CommonSearch

    Public Sub New(ByRef w As Object) 'set obect workspace
      MyBase.New(w)
    End Sub
    ''' <summary>
    ''' Probes fund record numbers 1 to 999 one at a time rather than asking for a count. Records
    ''' that fail to load or have an empty description are left out, and the key is the fund's own
    ''' FUNDID, not its record number.
    ''' </summary>
    Public Overrides Sub LoadRecsIfNeedBe()
      If listRead Then Exit Sub

      Dim fd As Object = ows.CreateCharityFund
      Dim ShortName As String = ""
      Dim i As Long = 1
      Dim fundID As String = ""

      For i = 1 To 999
        If fd.Load(i) Then
          fundID = fd.FUNDID
          ShortName = fd.DESCRIPTION
          ' Dictionary.Add raises an exception on a repeated fund ID, and listRead then stays
          ' False.
          If ShortName <> "" Then recList.Add(fundID, ShortName)
        End If
      Next
      fd = Nothing

      listRead = True
    End Sub
  End Class

  Public Class SageLine50courier
    Inherits SageLine50_CommonSearch

    Public Sub New(ByRef w As Object) 'set obect workspace
      MyBase.New(w)
    End Sub
    ''' <summary>
    ''' Opens the data object and reads records 1 to Count, keyed by record position. For example,
    ''' the third record with a non-empty name is stored under "3".
    ''' </summary>
    Public Overrides Sub LoadRecsIfNeedBe()
      If listRead Then Exit Sub

      Dim s As Object
      Dim Name As String = ""
      Dim Code As String = ""
      Dim skip As Long = 0

      s = ows.CreateObject("CourierWWWData")
      s.Open(0)
      Dim c As Integer = s.Count
      For r As Integer = 1 To c
        s.Read(r)
        Name = s.Fields.Item("NAME").Value
        If Name <> "" Then
          ' The Integer record number is converted implicitly to the String key.
          Code = r
          If Name <> "" Then
            recList.Add(Code, Name)
          Else
            skip += 1
            If skip > 10 Then Exit For
          End If
        End If
      Next r
      listRead = True
      s = Nothing
    End Sub
  End Class
End Class

Public Class SageLine50assetcat
  Inherits SageLine50_CommonSearch

  Public Sub New(ByRef w As Object) 'set obect workspace
    MyBase.New(w)
  End Sub

  Public Overrides Sub LoadRecsIfNeedBe()
    If listRead Then Exit Sub

    Dim s As Object
    Dim Name As String = ""
    Dim Code As String = ""
    Dim skip As Long = 0

    s = ows.CreateObject("AssetCategory")
    s.Open(0)
    Dim c As Integer = s.Count
    For r As Integer = 1 To c
      s.Read(r)
      Name = s.Fields.Item("NAME").Value
      If Name <> "" Then
        ' The key is the 1-based record position rather than a stored field, so a category's code
        ' follows its place in the record order.
        Code = r
        If Name <> "" Then
          recList.Add(Code, Name)
        Else
          skip += 1
          If skip > 10 Then Exit For
        End If
      End If
    Next r
    listRead = True
    s = Nothing
  End Sub

End Class
Public Class SageLine50disputeReasons
  Inherits SageLine50_CommonSearch

  Public Sub New(ByRef w As Object) 'set obect workspace
    MyBase.New(w)
  End Sub

  Public Overrides Sub LoadRecsIfNeedBe()
    If listRead Then Exit Sub

    Dim s As Object
    Dim Name As String = ""
    Dim Code As String = ""
    Dim skip As Long = 0

    s = ows.CreateDisputedReason
    ' Probes reason numbers 1 to 1000. The key comes from the loaded record's DisputeReasonID, so
    ' its codes can differ from the probe number.
    For r As Integer = 1 To 1000
      s.Load(r)
      If s.Name <> "" Then
        Name = s.Name.ToString
        Code = s.DisputeReasonID.ToString
        If Name <> "" Then
          recList.Add(Code, Name)
        Else
          skip += 1
          If skip > 10 Then Exit For
        End If
      End If
    Next r
    s = Nothing
    listRead = True
  End Sub

End Class
Public Class SageLine50accountStatus
  Inherits SageLine50_CommonSearch

  Public Sub New(ByRef w As Object) 'set obect workspace
    MyBase.New(w)
  End Sub

  ''' <summary>
  ''' Keys here are zero-based: record 1 is stored under "0" and record 2 under "1", so validate and
  ''' the search list expect codes starting at 0.
  ''' </summary>
  Public Overrides Sub LoadRecsIfNeedBe()
    Dim Name As String = ""

    If listRead Then Exit Sub

    Dim as0 As Object = ows.CreateObject("AccountStatusData")
    Dim c As Integer = as0.Count
    For r As Integer = 1 To c
      as0.Read(r)
      Name = as0.Fields.Item("STATUS").Value
      If Name <> "" Then
        recList.Add(r - 1, Name)
      End If
    Next r
    as0 = Nothing
    listRead = True
  End Sub
End Class
Public Class SageLine50department
  Inherits SageLine50_CommonSearch

  Public Sub New(ByRef w As Object) 'set obect workspace
    MyBase.New(w)
  End Sub
  ''' <summary>
  ''' Writes one row per cached department, with the key converted back to a number, and returns how
  ''' many rows were written. It loads the list first, so an export before any lookup still has
  ''' data.
  ''' </summary>
  Public Function exportToCSV(filename As String) As Long
    LoadRecsIfNeedBe()

    Dim lc As csvExportClass = New csvExportClass(filename,
                                                  Globals.acc.exportFormat_dp, Globals.acc.exportFormat_True, Globals.acc.exportFormat_False, Globals.acc.exportFormat_Date)
    Dim cnt As Long = 0
    ' The two header names must stay in the same order as the two appendLineData calls made for
    ' each row.
    lc.appendTitles("number,Name")

    Dim ent As KeyValuePair(Of String, String)
    For Each ent In recList
      Dim lName As String = ent.Value
      lc.appendLineData(CLng(ent.Key))
      lc.appendLineData(ent.Value)
      lc.finishedLine()
      lName = Nothing
      cnt += 1
    Next

    lc.save()
    lc = Nothing
    Return cnt

  End Function

  Public Overrides Sub LoadRecsIfNeedBe()
    If listRead Then Exit Sub

    ' Keys come from each record's NUMBER field, not its position. A department whose NUMBER is 12
    ' is found under "12" whatever row it is read from.
    Dim dd As Object = ows.CreateObject("DepartmentData")
    Dim ShortName As String = ""
    Dim DepartmentNumber As Long = 0
    Dim c As Integer = dd.Count
    For r As Integer = 1 To c
      dd.Read(r)
      ShortName = dd.Fields.Item("NAME").Value
      DepartmentNumber = dd.Fields.Item("NUMBER").Value
      If ShortName <> "" Then recList.Add(DepartmentNumber, ShortName)
    Next r
    dd = Nothing
    listRead = True
  End Sub

End Class
''' <summary>
''' Base for every lookup list. Subclasses override LoadRecsIfNeedBe to fill recList (code to
''' display name) and set listRead, and all lookups here call that method before touching recList.
''' </summary>
Public Class SageLine50_CommonSearch
  Friend ows As Object '  OBJECT WORKSPACE OBJECT
  Public recList As New Dictionary(Of String, String)
  ''' <summary>
  ''' False means recList must be filled on the next access. Subclasses set it True only after their
  ''' read loop finishes.
  ''' </summary>
  Friend listRead As Boolean = False

  Public Sub New(ByRef w As Object) 'set obect workspace
    ows = w
  End Sub
  ''' <summary>
  ''' Matches the exact, case-sensitive key. On failure it writes every valid code, comma separated,
  ''' into DataErrorText. For example, codes 1, 2 and 5 give "Code is invalid.  Valid codes are:1,
  ''' 2, 5". On success DataErrorText is left untouched.
  ''' </summary>
  Public Function validate(ByVal CellValue As String, ByRef DataErrorText As String) As Boolean
    LoadRecsIfNeedBe()

    Dim res As Boolean = recList.ContainsKey(CellValue)
    If res = False Then
      DataErrorText = "Code is invalid.  Valid codes are:"
      Dim lp As Long = 0
      For Each kvp As KeyValuePair(Of String, String) In recList
        If lp > 0 Then DataErrorText = DataErrorText + ", " + kvp.Key Else DataErrorText = DataErrorText + kvp.Key
        lp += 1
      Next
    End If
    Return res
  End Function
  Public Overridable Sub ResetAllCache()
    recList.Clear()
    listRead = False
  End Sub

  ''' <summary>
  ''' The base version does nothing, so a plain base instance always has an empty list.
  ''' </summary>
  Public Overridable Sub LoadRecsIfNeedBe()
  End Sub
  ''' <summary>
  ''' Returns "#INVALID" for an unknown code, or "" when ignoreINVALID is set. A stored name that is
  ''' literally "#INVALID" is also turned into "" in that case.
  ''' </summary>
  Public Function GetName(ByVal Code As String, Optional ByVal ignoreINVALID As Boolean = False) As String
    GetName = "#INVALID"
    LoadRecsIfNeedBe()

    If recList.ContainsKey(Code) Then
      Dim lName As String = recList.Item(Code)
      If Not IsNothing(lName) Then GetName = lName
    End If
    If ignoreINVALID And GetName = "#INVALID" Then GetName = ""
  End Function
  Friend Function SearchForTyedSoFar(ByVal LookupInFilterRow As Boolean,
                                     ByVal TyedSoFar As String,
                                     ByVal WindowTitle As String,
                                     Optional ByVal andReturnCommaName As Boolean = False) As String
    SearchForTyedSoFar = ""
    Dim EveryThing As Boolean = False
    Dim DoNameSearch As Boolean = False
    ' Sets EveryThing by reference from the typed text. When it is True, every entry is listed
    ' whatever was typed.
    Globals.settings.ShouldDoAFullNameSearch(TyedSoFar, EveryThing, DoNameSearch)
    ' Empty text without the everything flag returns "" without loading the list or showing a
    ' dialog.
    If TyedSoFar = "" And Not EveryThing Then
      'dont bother just lookup as we know they have typed zero charactors so do nothing
    Else
      Dim AddLineDatadisplayListForm As frmDisplayList2Col
      ' Repeats only when the user presses refresh in the dialog. Every other outcome leaves the
      ' loop.
      Do
        LoadRecsIfNeedBe()

        AddLineDatadisplayListForm = New frmDisplayList2Col
        AddLineDatadisplayListForm.ListViewBox.Items.Clear()
        Dim AddLineDatanewListItem As ListViewItem
        Dim AddLineDatatempStr As String = ""
        Dim lextra As String = ""
        Dim lp As Long = 0
        Dim lcode As String = ""
        Dim TheCodeSoFar As String = ""
        Dim TLen As Integer = Len(TyedSoFar)
        Dim UTyedSoFar As String = UCase(TyedSoFar)

        For Each kvp As KeyValuePair(Of String, String) In recList
          lcode = ""
          lextra = kvp.Value
          Dim UseThis As Boolean = False

          If EveryThing Then
            UseThis = True
          Else
            'now for normal alpha /part list jobs
            If Left(kvp.Key, TLen) = UTyedSoFar Or InStr(lextra, UTyedSoFar, vbTextCompare) > 0 Then
              UseThis = True
            End If
          End If
          If UseThis Then
            ' The first match is remembered and preselected, so a single match can be returned
            ' without the dialog.
            If lp = 0 Then TheCodeSoFar = kvp.Key
            AddLineDatanewListItem = New System.Windows.Forms.ListViewItem
            AddLineDatanewListItem.Text = kvp.Key
            If lp = 0 Then
              AddLineDatanewListItem.Selected = True
            End If
            AddLineDatanewListItem.SubItems.Add(lextra)
            AddLineDatadisplayListForm.ListViewBox.Items.Add(AddLineDatanewListItem)
            lp = lp + 1
          End If
        Next
        'end of finding type jobs plus fall back clauses
        If lp = 1 Then
          If andReturnCommaName Then
            SearchForTyedSoFar = TheCodeSoFar + ", " + GetName(TheCodeSoFar)
          Else
            SearchForTyedSoFar = TheCodeSoFar
          End If
          Exit Do
        End If
        If lp > 0 Then
          AddLineDatadisplayListForm.Text = WindowTitle
          AddLineDatadisplayListForm.enableRefresh()
          AddLineDatadisplayListForm.ShowDialog()
          ' When the dialog closes without refresh, the code is returned only if retOk is set.
          ' Otherwise the result stays "".
          If AddLineDatadisplayListForm.retRefresh = False Then
            If AddLineDatadisplayListForm.retOk Then
              SearchForTyedSoFar = AddLineDatadisplayListForm.ret_Code
              If andReturnCommaName Then SearchForTyedSoFar = SearchForTyedSoFar + ", " + GetName(SearchForTyedSoFar)
            End If
            Exit Do
          End If
          ' Clears the cache so the next pass of the loop reloads from the workspace before
          ' rebuilding the dialog.
          ResetAllCache()
        Else
          'nothing to do - but we dont want to save the empty list
          Exit Do
        End If
      Loop
      AddLineDatadisplayListForm = Nothing
    End If
  End Function
End Class
''' <summary>
''' Remembers exception IDs the user has allowed, either for the current import or for the life of
''' this object.
''' </summary>
Public Class zsage50exceptionHandler
  Public allowableThisImport As New Dictionary(Of String, SageLine200excpt)
  Public allowableAllImport As New Dictionary(Of String, SageLine200excpt)
  Public Enum exceptionQresponse
    Proceed
    ProceedThisImport
    ProceedAlways
    CancelAll
  End Enum

  ''' <summary>
  ''' Clears only the per-import set. IDs in allowableAllImport stay allowed across imports.
  ''' </summary>
  Public Sub resetNewImport()
    allowableThisImport.Clear()
  End Sub
  ''' <summary>
  ''' Returns the user's choice only and adds nothing to either set. Dialog result 1, 2 or 3 maps to
  ''' the three proceed values, and anything else, including closing the dialog, gives CancelAll.
  ''' </summary>
  Public Function AskAboutException(ByVal Mess1 As String, ByVal Mess2 As String, ByVal Title As String,
                                    Optional ByVal showThinkAboutThis As Boolean = False) As exceptionQresponse
    Dim frm200excpt = New frm200exceptionDialog
    With frm200excpt
      .Text = Title
      .Label1.Text = Mess1
      .Label2.Text = Mess2
      If showThinkAboutThis Then .LabelThink.Visible = True
      .ShowDialog()
      Select Case .ret
        Case 1
          AskAboutException = exceptionQresponse.Proceed
        Case 2
          AskAboutException = exceptionQresponse.ProceedThisImport
        Case 3
          AskAboutException = exceptionQresponse.ProceedAlways
        Case Else
          AskAboutException = exceptionQresponse.CancelAll
      End Select
    End With
  End Function

  ''' <summary>
  ''' Adding an ID that is already present does nothing, so repeated calls are harmless.
  ''' </summary>
  Public Sub AddAllImport(ByVal exceptionID As String)
    If Not allowableAllImport.ContainsKey(exceptionID) Then
      allowableAllImport.Add(exceptionID, New SageLine200excpt)
    End If
  End Sub
  Public Sub AddThisImport(ByVal exceptionID As String)
    If Not allowableThisImport.ContainsKey(exceptionID) Then
      allowableThisImport.Add(exceptionID, New SageLine200excpt)
    End If
  End Sub
  ''' <summary>
  ''' An ID counts as ignored if it is in either set. The permanent set is checked first, but both
  ''' checks give the same result.
  ''' </summary>
  Public Function isIgnored(ByVal exceptionID As String) As Boolean
    If allowableAllImport.ContainsKey(exceptionID) Then
      Return True
    ElseIf allowableThisImport.ContainsKey(exceptionID) Then
      Return True
    Else
      Return False
    End If
  End Function
  Private Sub logException(ByVal Operation As String, ByVal ClassName As String, ByVal Number As String, ByVal message As String)
    Globals.Tools.logs.LogToFile("exceptions", Operation, ClassName, Number, message, vbCrLf, "", "", "", "", "", "", 1024000, 0)
  End Sub
  Public Class SageLine200excpt
    Public exceptionList As New ArrayList 'NOT USED AT PRESENT
  End Class
End Class
