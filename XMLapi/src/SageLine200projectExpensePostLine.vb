' Turns one expense line, supplied through the public Pe fields, into a Sage 200 project expense
' claim in two calls. PostLineStage1 first checks that expense sheet entry is enabled. It then has
' GetExpenseData resolve the expense group, item, currency, project, project item and resource
' into an ExpenseForCreate held in expenseObj, setting ErrorText on the first failure.
' PostLineStage2 passes that stored object to an ExpenseRecordCoordinator and records the claim
' number, so it must follow a successful Stage1 on the same instance. The unit cost, total and
' status are written back to the Set fields for the caller.
Imports Sage.Common.Collections.Generic
Imports Sage.Accounting.People
Imports Sage.Accounting.Exceptions.Common
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.Contracts.TimesheetsAndExpenses
Imports Sage.Accounting.ProjectCosting
Imports Sage.Accounting.TimesheetAndExpenses


''' <summary>
''' Each instance carries one claim line: callers fill the Pe fields, call PostLineStage1 then
''' PostLineStage2, and read the Set fields and PeClaimNo afterwards.
''' </summary>
Public Class SageLine200projectExpensePostLine

    ' Resource identifier. 
    Public PeWorksNumber As String = "" ' <WorksNumber>52788</WorksNumber>

    'Line narrative
    Public PeNarative As String = "" '<LineNarrative>ext c/c car park</LineNarrative>

    ' Date entered format: DD/MM/YYYY e.g '14 Oct 2016'  '<Date>01/04/2015</Date>
    Public PeDate As DateTime = Sage.Common.Clock.Today '<Date>
    'expense claim reference
    Public PeReference As String = "" '<Reference>Reference</Reference>
    Public PeNotes As String = "" ' <Notes>Note</Notes>

    ' posting is against external project code.
    Public PeProjectCode As String = "" '"<ProjectCode>WEBTEST</ProjectCode>
    '<ProjectItem>EssPC</ProjectItem> nvarchar (75)
    Public PeProjectItem As String = ""
    Public PePhaseFilter As String = ""
    Public PeStatus As targetExpStatusRec = targetExpStatusRec.Saved ' <Claimstage>Saved</Claimstage>
    ' category code of the expense
    Public PeExpenseGroup As String = "" ' <AccountCode>CAR</AccountCode>

    ' Expense Item (detail) code 'fuel'
    Public PeExpenseItem As String = "" ' <DetailCode>FUE</DetailCode> string
    ' Unit cost Mandatory might be overriden by expense item (detail)
    Public PeCost As Double = -1   ' 1.56 Double. Sage Units cost
    ''' <summary>
    ''' GetExpenseData overwrites this with the computed tax, so a value set by the caller does not
    ''' reach the posted line.
    ''' </summary>
    Public PeCostTax As Double = -1   ' 1.56 Double. Sage Units cost

    ''' <summary>
    ''' Matched by ISO code against the database currencies; an unknown code fails the line.
    ''' </summary>
    Public PeCurrency As String = "" '<Currency>GBP</Currency>
    ''' <summary>
    ''' Multiplied by PeCost to give the gross line total.
    ''' </summary>
    Public PeQty As Double = 1    ' <Quantity>1.5</Quantity>
    '...if account code is unit based then cost is included in expense item and the expenseitem.unitrate will override any supplied cost

    'returned values........
    Public SetStatusString As String = ""

    ''' <summary>
    ''' Set to PeCost * PeQty after any unit-rate override, so it reflects the cost actually posted.
    ''' </summary>
    Public SetTotalCost As Double = 0.0 ' Sage units
    Public PeReceiptAtt As Boolean = False '<ReceiptAttached>0</ReceiptAttached>

    ''' <summary>
    ''' Set to True only when the expense item is unit based and its rate replaced PeCost.
    ''' </summary>
    Public SetCostWasOveridden As Boolean = False
    Public SetUnitCost As Double = 0.0 ' Sage units
    ''' <summary>
    ''' Built by PostLineStage1 and consumed by PostLineStage2; GetExpenseData hands back Nothing
    ''' when it stops on an error.
    ''' </summary>
    Dim expenseObj As ExpenseForCreate

    'EBR
    '<ExpenseReference>00209</ExpenseReference>
    'OUT
    '<ClaimNumber>Expense: 00209</ClaimNumber>Expense: 00209</ClaimNumber>
    Public PeClaimNo As Object = ""

    ''' <summary>
    ''' Returns True only when ErrorText comes back empty; on an exception the message is prefixed
    ''' with the method name and the function ends with its default value, False.
    ''' </summary>
    Public Function PostLineStage1(ByRef ErrorText As String) As Boolean
        Try
            ' Checked first so that no lookups run when the database's expense defaults disallow
            ' expense sheet entry.
            If Not acc.curDB.jobCosting.expense.defaults.AllowExpenseSheetEntry Then
                ErrorText = "Expense entry not enabled in Sage 200."
                Return False
            End If

            ' Cleared before the call because GetExpenseData signals a failed lookup by filling
            ' ErrorText.
            ErrorText = ""
            expenseObj = GetExpenseData(ErrorText) ' set up object from input parameters.
            If ErrorText <> "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            ErrorText = "SageLine200projectExpensePostLine.PostLineStage1 " & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Resolves each input code in a fixed order (group, item, currency, project, project item,
    ''' resource) through acc.curDB and stops at the first failure with a message naming the bad
    ''' value. Along the way it also sets SetUnitCost, SetCostWasOveridden, SetStatusString and
    ''' SetTotalCost.
    ''' </summary>
    Private Function GetExpenseData(ByRef ErrorText As String) As ExpenseForCreate
        Dim TargetGroupID As Int64 = 0
        Dim TargetItemID As Int64 = 0

        ' Codes are upper-cased before lookup, so 'car' and 'CAR' reach the same group and item.
        PeExpenseGroup = UCase(PeExpenseGroup)
        PeExpenseItem = UCase(PeExpenseItem)
        ' The group is optional; when blank, the item is looked up by its code alone and the group
        ' ID is taken from the item found.
        If PeExpenseGroup <> "" Then
            TargetGroupID = acc.curDB.jobCosting.expense.expenseCat.GetIdByCode(PeExpenseGroup)
            ' A GetIdByCode result of 0 is treated as not found.
            If TargetGroupID = 0 Then
                ErrorText = "Invalid Expense Group '" & PeExpenseGroup & "'"
                Exit Function
            End If
        End If

        Dim ExpensecodeObj As ExpenseCategoryItem = Nothing

        ExpensecodeObj = acc.curDB.jobCosting.expense.expenseItem.getObjByCode(PeExpenseGroup, PeExpenseItem, ErrorText)
        If IsNothing(ExpensecodeObj) Then
            If PeExpenseGroup <> "" Then
                ErrorText = "Invalid Expense Code '" & PeExpenseItem & "' and Expense Group combination '" & PeExpenseGroup & "'"
            Else
                ErrorText = "Invalid Expense Code '" & PeExpenseItem & "'"
            End If
            Exit Function
        Else
            ' The item's own parent category replaces any group ID found above, so the group and
            ' item posted always belong together.
            TargetItemID = CLng(ExpensecodeObj.PrimaryKey.DbValue)
            TargetGroupID = ExpensecodeObj.ParentCategoryID
            ' For unit-based items the stored rate wins over the supplied cost; e.g. a rate of
            ' 0.45 with PeQty 100 gives a line total of 45 whatever PeCost was.
            If ExpensecodeObj.IsUnitBased Then
                PeCost = ExpensecodeObj.UnitRate
                SetUnitCost = ExpensecodeObj.UnitRate
                SetCostWasOveridden = True
            End If
        End If

        Dim CurObj As Sage.Accounting.SystemManager.FinancialCurrency
        CurObj = acc.curDB.currency.getObjByISOcode(PeCurrency)
        If IsNothing(CurObj) Then
            ErrorText = "Invalid Currency Code '" & PeCurrency & "'"
            Exit Function
        End If
        ' LineTot is treated as the gross amount: tax is computed from it and the net amount below
        ' is gross minus tax.
        Dim LineTot As Double = PeCost * PeQty
        ' calc the tax - note  tax is not passed in via input parameters yet.
        Dim TaxRate As Double = ExpensecodeObj.TaxCode.TaxRate
        ' Tax is computed only for the base currency; other currencies post zero tax. Example:
        ' PeCost 1.56 and PeQty 1.5 give LineTot 2.34; a rate of 20 becomes 0.2, giving tax 0.468
        ' and a NetAmount of 1.872.
        If TaxRate <> 0.0 And CurObj.ThisIsBaseCurrency Then
            TaxRate = TaxRate / 100.0
            PeCostTax = LineTot * TaxRate
        Else
            PeCostTax = 0.0
        End If

        If TargetItemID = 0 Then ' JCC or JCT but not JCE
            Exit Function
        End If

        Dim TargetProjectObj As PCProject

        ' A code such as 'PROJ/PH1' is split: ExtractCode supplies the project code, and whatever
        ' ProjectPhaseStuff holds afterwards becomes the phase filter used to check the project
        ' item's parent.
        If InStr(PeProjectCode, "/", CompareMethod.Text) > 0 Then ' allow use of old style code by splitting the code at '/'.
            Dim ProjectPhaseStuff As String = PeProjectCode
            PeProjectCode = Tools.Text.ExtractCode(ProjectPhaseStuff, True, "/")
            PePhaseFilter = ProjectPhaseStuff
        End If

        TargetProjectObj = acc.curDB.jobCosting.project.getObjByProjectCode(PeProjectCode)
        If IsNothing(TargetProjectObj) Then
            ErrorText = "Invalid Project code '" & PeProjectCode & "'"
            Exit Function
        End If
        ' ProjNum  PS 
        Dim ProjAccountObj As Sage.Accounting.TimesheetAndExpenses.ActivityGroup
        ' Fetches the timesheet project rooted at the project's item ID; only its direct Children
        ' are searched for the project item code.
        ProjAccountObj = Sage.Accounting.TimesheetAndExpenses.ActivityGroupFactory.Factory.FetchTimesheetProject(TargetProjectObj.PCProjectItemID, True)

        ' find the sage200 project object (PCProjectItemID of the project item) and project item code, based on passed external project code.
        'were dealing with PS project items not JCT items as the code is not recognised in JCT.
        Dim ProjectItem As Int64 = 0
        Dim matchFound As Boolean = False
        ' The first child whose Code equals PeProjectItem, and passes the phase check when a phase
        ' is given, decides the match.
        For Each ProjectComp As Sage.Accounting.TimesheetAndExpenses.ActivityComponent In ProjAccountObj.Children
            If ProjectComp.Code = PeProjectItem Then
                ' With a phase filter, a child with the right code is accepted only if its parent
                ' project item's code equals the filter; otherwise the loop moves on to later
                ' children with the same code.
                If PePhaseFilter <> "" Then
                    Dim ProjItemObj As Sage.Accounting.TimesheetAndExpenses.ActivityItem = ProjectComp
                    Dim ParentID As Int64 = ProjItemObj.PCProjectCostItem.PCProjectItemParentID
                    ' Queries the project status views filtered on the parent's PCProjectItemID
                    ' and takes the first row to read the parent's code.
                    Dim ProjectStatusViews As New Sage.Accounting.ProjectCosting.Views.PCProjectStatusViews()
                    ProjectStatusViews.Query.Filters.Add(New Sage.ObjectStore.Filter("PCProjectItemID", Sage.Common.Data.FilterOperator.Equal, New Sage.Common.Data.DbKey(ParentID)))
                    Dim Projectview As Sage.Accounting.ProjectCosting.Views.PCProjectStatusView = ProjectStatusViews.First
                    If Not IsNothing(Projectview) Then
                        If Projectview.Code = PePhaseFilter Then
                            ' The phase only checks the parent; the ID kept is the cost item's own
                            ' ID, as in the branch without a phase.
                            ProjectItem = ProjItemObj.PCProjectCostItem.PCProjectItemID
                            matchFound = True
                            Exit For
                        End If
                    Else
                        ' A missing parent view ends the lookup at once with an error rather than
                        ' trying further children.
                        ErrorText = "Cannot find Phase '" & PePhaseFilter & "' and Project Item '" & PeProjectItem & "' combination"
                        Exit Function
                    End If
                Else
                    Dim ProjItemObj As Sage.Accounting.TimesheetAndExpenses.ActivityItem = ProjectComp
                    ProjectItem = ProjItemObj.PCProjectCostItem.PCProjectItemID
                    matchFound = True
                    Exit For
                End If
            End If
        Next
        ' Reached when no child has the code, or when every child with the code has a parent from
        ' a different phase.
        If Not matchFound Then
            If PePhaseFilter <> "" Then
                ErrorText = "No match for Project '" & PeProjectCode & "' and Project Item'" & PeProjectItem & "' with Phase '" & PePhaseFilter & "'"
            Else
                ErrorText = "No match for Project '" & PeProjectCode & "' and Project Item'" & PeProjectItem & "'"
            End If
            Exit Function
        End If

        ' resource data : PaymentMethod BankAccountID SupplierID PersonID
        Dim ResourceObj As Sage.Accounting.People.HumanResource
        Dim ResourceCodeID As Int64 = 0

        ' The resource is found by works number; the payment method, bank account and supplier
        ' used below come from this object.
        ResourceObj = acc.curDB.jobCosting.resource.getObjByWorksNumber(PeWorksNumber)
        If IsNothing(ResourceObj) Then
            ErrorText = "Resource is invalid, works No = '" & PeWorksNumber & "'"
            Exit Function
        Else
            ResourceCodeID = ResourceObj.PersonID
        End If


        Dim ExpenseDetsObj As New ExpenseForCreate
        ' PeStatus is passed by its numeric value, so the numbers in targetExpStatusRec must line
        ' up with ExpenseSheetStatusEnum.
        ExpenseDetsObj.ExpenseSheetStatus = PeStatus
        ' Cashbook resources are paid into their bank account; any other payment method is posted
        ' as SupplierAccount against the resource's supplier.
        If ResourceObj.PaymentMethod = Sage.Accounting.Contracts.TimesheetsAndExpenses.PaymentMethodEnum.Cashbook Then
            ExpenseDetsObj.BankAccountId = ResourceObj.BankAccountID
            ExpenseDetsObj.PaymentMethod = Sage.Accounting.Contracts.TimesheetsAndExpenses.PaymentMethodEnum.Cashbook
            ' claim number generated automatically.
        Else
            ExpenseDetsObj.SupplierAccountId = ResourceObj.SupplierID
            ExpenseDetsObj.PaymentMethod = Sage.Accounting.Contracts.TimesheetsAndExpenses.PaymentMethodEnum.SupplierAccount
        End If

        ExpenseDetsObj.CurrencyId = CurObj.SYSCurrencyID
        ' The tax code comes from the expense item, the same source as the rate used for
        ' PeCostTax.
        ExpenseDetsObj.TaxCodeId = ExpensecodeObj.TaxCode.PrimaryKey.DbValue() 'TaxCodeID
        ExpenseDetsObj.CategoryGroupId = TargetGroupID
        ExpenseDetsObj.CategoryItemId = TargetItemID ' aka ExpenseDetail
        ExpenseDetsObj.ClaimDate = PeDate
        ExpenseDetsObj.DateIncurred = PeDate
        ' The cost item's PCProjectItemID from the child search above.
        ExpenseDetsObj.ProjectItemId = ProjectItem
        ExpenseDetsObj.Quantity = PeQty
        ExpenseDetsObj.Reference = PeNarative
        ExpenseDetsObj.GrossAmount = LineTot
        ExpenseDetsObj.TaxAmount = PeCostTax
        ExpenseDetsObj.NetAmount = LineTot - PeCostTax
        ExpenseDetsObj.Reference = PeReference
        ExpenseDetsObj.Notes = PeNotes

        ' ReceiptAttached keeps its default unless the caller flags a receipt.
        If PeReceiptAtt Then
            ExpenseDetsObj.ReceiptAttached = Sage.Accounting.Contracts.TimesheetsAndExpenses.ExpenseReceiptAttachedStatusEnum.Yes
        End If


        SetStatusString = PeStatus.ToString
        ' Uses PeCost after any unit-rate override, giving the same product as LineTot.
        SetTotalCost = PeCost * PeQty

        Return ExpenseDetsObj
    End Function

    ''' <summary>
    ''' Needs expenseObj from a successful PostLineStage1. Returns True only when the coordinator
    ''' reports no errors; error descriptions are joined into ErrorText with no separator, and
    ''' exceptions end with the default False.
    ''' </summary>
    Public Function PostLineStage2(ByRef ErrorText As String) As Boolean
        Try
            Dim NewClaimNo As String = ""
            Dim recordCoordinator As Sage.Accounting.TimesheetAndExpenses.ExpenseRecordCoordinator = Sage.Accounting.TimesheetAndExpenses.ExpenseRecordCoordinator.CreateNew()

            ' The next claim number is read from the expenses configuration before Create runs,
            ' and this value is what the caller gets back in PeClaimNo.
            NewClaimNo = CStr(ExpensesConfigFactory.Factory.Fetch.NextExpenseClaimNumber)
            Dim confirmation As IExpenseConfirmation = recordCoordinator.Create(expenseObj)

            ' Check for errors (and handle) -----
            If recordCoordinator.HasErrors Then
                ' Return error(s)
                Dim ErrStr As New System.Text.StringBuilder
                ' Each error's Description is appended in the order the coordinator lists them.
                For Each ErrItem As Sage.Common.Faults.ApplicationError In recordCoordinator.Errors
                    ErrStr.Append(ErrItem.Description)
                Next
                ErrorText = ErrStr.ToString
            Else
                PeClaimNo = NewClaimNo
                Return True
            End If

        Catch ex As Exception
            ErrorText = "SageLine200projectExpensePostLine.PostLineStage2" & ex.Message
        End Try

    End Function

    ' this is not expense object it is expense anc claim
    ' posting is by project and project item (works order nos are not allowed in here)
    Friend Class ExpenseForCreate
        Implements IExpense
        ''' <summary>
        ''' Properties match IExpense one-for-one; only those GetExpenseData assigns carry data, and
        ''' the rest keep their defaults (Nothing for nullables and strings).
        ''' </summary>
        Public Property CategoryGroupId As Long? Implements IExpense.CategoryGroupId
        Public Property CategoryItemId As Long? Implements IExpense.CategoryItemId
        Public Property ClaimRecordId As Long? Implements IExpense.ClaimRecordId
        Public Property DateIncurred As Date Implements IExpense.DateIncurred
        Public Property ExpenseRecordStatus As Sage.Accounting.Contracts.TimesheetsAndExpenses.ExpenseSheetStatusEnum Implements IExpense.ExpenseRecordStatus
        Public Property GrossAmount As Decimal? Implements IExpense.GrossAmount
        Public Property NetAmount As Decimal? Implements IExpense.NetAmount
        Public Property Notes As String Implements IExpense.Notes
        Public Property ProjectId As Long? Implements IExpense.ProjectId
        Public Property ProjectItemId As Long? Implements IExpense.ProjectItemId
        Public Property Quantity As Decimal? Implements IExpense.Quantity
        Public Property ReceiptAttached As Sage.Accounting.Contracts.TimesheetsAndExpenses.ExpenseReceiptAttachedStatusEnum Implements IExpense.ReceiptAttached
        Public Property TaxAmount As Decimal? Implements IExpense.TaxAmount
        Public Property TaxCodeId As Long? Implements IExpense.TaxCodeId
        Public Property BankAccountId As Long? Implements IExpense.BankAccountId
        Public Property ClaimDate As Date Implements IExpense.ClaimDate
        Public Property ClaimNumber As String Implements IExpense.ClaimNumber
        Public Property ClaimSheetId As Long? Implements IExpense.ClaimSheetId
        Public Property CombinedOpLock As Byte() Implements IExpense.CombinedOpLock
        Public Property CurrencyId As Long Implements IExpense.CurrencyId
        Public Property ExpenseSheetStatus As Sage.Accounting.Contracts.TimesheetsAndExpenses.ExpenseSheetStatusEnum Implements IExpense.ExpenseSheetStatus
        Public Property GrossAmountTotal As Decimal? Implements IExpense.GrossAmountTotal
        Public Property NominalAccountNumber As String Implements IExpense.NominalAccountNumber
        Public Property PaymentMethod As Sage.Accounting.Contracts.TimesheetsAndExpenses.PaymentMethodEnum Implements IExpense.PaymentMethod
        Public Property Reference As String Implements IExpense.Reference
        Public Property RejectReason As String Implements IExpense.RejectReason
        Public Property SupplierAccountId As Long? Implements IExpense.SupplierAccountId
    End Class

    Enum targetExpPaymentMeth
        None = 0
        Cashbook = 1
        BACS = 2
        Payroll = 3
        SupplierAccount = 4
    End Enum

    ''' <summary>
    ''' PeStatus defaults to Saved; the value is passed to Sage by number and also returned as text
    ''' through SetStatusString, e.g. 'Saved'.
    ''' </summary>
    Enum targetExpStatusRec
        none = -1
        Draft = 0
        Saved = 1
        Submitted = 2
        Rejected = 3
        Authorised = 4
        Posted = 5
        Complete = 6
    End Enum

End Class
