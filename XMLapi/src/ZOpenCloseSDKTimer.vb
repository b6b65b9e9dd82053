''' <summary>
''' Keeps one company open at a time and closes it after about six idle tocks. OpenToolkit and
''' ToolkitInUse reset the idle count.
''' </summary>
Public Class ZOpenCloseSDKTimer

    Dim MinuteCount As Long = 0
    Dim ToolKitIsOpen As Boolean = False
    Dim f As frmMain    ' this points to the form of the main class, so we can send it feedback when Toolkit is opened/closed

    Dim lockOutCounter = New Object()
    Dim LastOpenOLECode As String = ""
    Dim LastCompanyOpened As String = ""

    Public Sub New(f2 As frmMain)
        f = f2
    End Sub

    Public Function getLastOpenOLECode() As String
        Return LastOpenOLECode
    End Function

    Public Sub tock()
        ' so if something else is accessing the toolkit, it is not closed
        If MinuteCount < 1000 Then MinuteCount += 1
        ' The close happens on the sixth tock after the last reset.
        If MinuteCount > 5 Then
            If ToolKitIsOpen Then
                ToolKitIsOpen = False
                main.LogToStatus("Closing toolkit because no use", 0)
                CloseToolkit()
            End If
        End If
    End Sub

    Public Sub ToolkitInUse()
        ' so if something else is accessing the toolkit, it is not closed
        MinuteCount = 0
    End Sub

    Private Function OpenAccounts(OLECode As String, ByRef ErrString As String, userName As String, password As String) As String
        Dim result As String
        Dim serviceLevel As Boolean = False ''20210108  sage200onlineLib.OpenDatabase in sage200 does not use this. for sage50 it is odd that we are using service level.
        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
                '20210108  sage200onlineLib uses password and username
                If Not sageOnLine.ChangeOrOpenCompany(OLECode, False) Then   '20210106  change this to open the company - 20210601
                    result = "#INVALID"
                    ErrString = "ERROR Company:" & OLECode & " is invalid. Values are " & sageOnLine.GetCompanyCommaListToDisplay()
                Else
                    result = sageOnLine.curDB.CompanyName
                End If
            Case "50"
                If Not acc.OpenDatabase(OLECode, ErrString, serviceLevel, userName, password) Then
                    result = "#INVALID"
                    ErrString = "ERROR Company:" & OLECode & " is invalid. Values are " & acc.GetCompanyCommaListToDisplay()
                Else
                    result = acc.curDB.CompanyList_Name
                End If
        End Select

        ' Any other AccountsAppID leaves result as Nothing, which the = "" test in OpenToolkit
        ' treats as a failure.
        Return result
    End Function

    Public Function OpenToolkit(CompanyOLE As String, userName As String, password As String) As String
        Dim result As String = "#INVALID"
        Tools.Text.ExtractCodeIfNeedBe(CompanyOLE, ",") ' in case we only have the NAME given, and not the CODE

        SyncLock (lockOutCounter)
            ' This is reset inside the lock so a tock can't count this call as idle time.
            MinuteCount = 0
            If LastOpenOLECode <> CompanyOLE And LastOpenOLECode <> "" Then
                CloseToolkit()
            End If
            If Not ToolKitIsOpen Then
                ' This is set before the attempt and stays True on failure. Later calls then
                ' return the cached LastCompanyOpened without retrying until tock or CloseToolkit
                ' clears it.
                ToolKitIsOpen = True
                Dim errString As String = ""
                LastCompanyOpened = ""

                Status.LogAndRecordActivityMessage("Opening Sage 50 company...." & CompanyOLE & " please wait")
                result = OpenAccounts(CompanyOLE, errString, userName, password)

                LastOpenOLECode = CompanyOLE ' before we check for #INVALID - so if we call it agian it won't keep calling it - causing hangs *10
                LastCompanyOpened = result
                If result = "#INVALID" Or result = "" Then
                    main.LogToStatus(errString, 0)
                    Tools.logs.LogErrorMessage(errString)
                    Tools.WaitFor(2)  ' need this to stop it doing it again last time
                Else
                    Status.LogToTransactionLog("Open Company:" & CompanyOLE & "=" & result, False)
                    If registration.IsOnTrial Then
                        If Not registration.areWeUsingDemoCompany Then
                            MsgBox("Sorry cannot use with live company until registered.")
                            ' This still begins with "#INVALID", so callers testing that prefix
                            ' see a refusal.
                            result = "#INVALID no license"
                        End If
                    End If
                End If
                main.LogToStatus("Open Company:" & CompanyOLE & "=" & result, 0)
                Tools.logs.LogErrorMessage("Open Company:" & CompanyOLE & "=" & result)
            Else
                result = LastCompanyOpened
            End If
        End SyncLock

        Return result
    End Function

    Public Sub CloseToolkit()
        ' LastOpenOLECode is kept, so the next open for a different code first closes all
        ' databases again.
        LastCompanyOpened = ""

        Select Case settings.AccountsAppID
            Case "200STD", "200EXT"
                sageOnLine.CloseDatabaseALL()
            Case "50"
                acc.CloseDatabaseALL()
        End Select
        ToolKitIsOpen = False

    End Sub

End Class
