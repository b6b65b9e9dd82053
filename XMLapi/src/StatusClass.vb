''' <summary>
''' Tracks the logging state of one import transaction: error and warning counts, activity, error
''' and unread-tag text, and the current file, field and account. StartTransaction clears everything
''' and turns on activity capture. The LogAndRecord methods then append to these buffers and also
''' report through Tools.logs.LogToFile and main.LogToStatus. If any error was counted,
''' EndTransaction builds an error report, can mail it, writes importInfo notes into the XML and
''' puts the file in the failed folder, then resets. GetXmlContentsToFile loads the raw XML so that
''' GetDetailedLog can include it in the debug and timestamped logs.
''' </summary>
Public Class StatusClass
    Public LineCountIfProcessingLines As Long = 0
    Public ErrorCount As Long = 0
    Public WarningCount As Long = 0
    Public TextToHelpIDRecordIfError As String
    Public SetDefaultValuesWhenWrittingFields As Boolean
    Public Filename As String
    Public LastFieldNameProcessed As String = ""
    Public LastAccountCode As String = ""

    ''' <summary>
    ''' Collects text passed to AddToTransactionLog; it heads the detailed log, and a "_activty_"
    ''' marker inside it is where the activity section gets inserted.
    ''' </summary>
    Private AddToTransactionLogSt As String = ""
    ''' <summary>
    ''' Holds the loaded file text with a submission header in front of it, set by
    ''' GetXmlContentsToFile.
    ''' </summary>
    Private xml As String = ""
    Private TransActivity As String = ""
    Private TransError As String = ""
    Private TagsNotRead As String = ""
    Private TransactionInfo As String = ""
    ''' <summary>
    ''' While true, LogAndRecordActivityMessage also appends to TransActivity; it is only set by
    ''' StartTransaction, so activity logged outside a transaction reaches the log and status but
    ''' not the report.
    ''' </summary>
    Private logTransActivity As Boolean = False
    Public AddingNewRecord As Boolean = False
    Public StopImportDueToConversionError As Boolean = False
    ''' <summary>
    ''' Clears per-transaction buffers and counters only; StopImportDueToConversionError,
    ''' SetDefaultValuesWhenWrittingFields and TextToHelpIDRecordIfError keep their values across
    ''' transactions.
    ''' </summary>
    Public Sub resetTransaction()
        AddToTransactionLogSt = ""
        xml = ""
        TransActivity = ""
        TransError = ""
        LastFieldNameProcessed = ""
        LastAccountCode = ""
        logTransActivity = False
        ' Filename and xml are wiped here, so GetXmlContentsToFile must run after StartTransaction
        ' or its results are lost.
        Filename = ""
        ErrorCount = 0
        WarningCount = 0
        AddingNewRecord = False
        TransactionInfo = ""
        TagsNotRead = ""
        LineCountIfProcessingLines = 0
    End Sub
    Public Function getTransactionInfo() As String
        Dim t = TransactionInfo
        ' Sections are added only when non-empty; with no unread tags and no activity,
        ' TransactionInfo is returned unchanged.
        If TagsNotRead <> "" Then t = t & vbCrLf & vbCrLf & "===== Data not recognised =====" & vbCrLf & TagsNotRead
        If TransActivity <> "" Then t = t & vbCrLf & vbCrLf & "===== Acitivity and warnings =====" & vbCrLf & TransActivity
        Return t
    End Function
    Public Sub setTransactionInfo(t As String)
        TransactionInfo = t
    End Sub
    Public Sub setTagsNotRead(title As String, t As String)
        ' Empty text adds nothing, so no empty headings appear; blocks are concatenated with no
        ' separator after t.
        If t <> "" Then TagsNotRead &= "======= " & title & " =======" & vbCrLf & t
    End Sub
    Public Sub StartTransaction()
        resetTransaction()
        logTransActivity = True  ' ensure that we set this to true on start
    End Sub
    ' this should be called once a transaction ends
    Public Sub EndTransaction(FileName As String)

        ' Only a non-zero ErrorCount builds the failure report; a transaction with just warnings
        ' goes straight to the debug dump and reset.
        If ErrorCount > 0 Then
            Dim LastAccc As String = ""
            ' The account line is included only when an account code was recorded.
            If LastAccountCode <> "" Then LastAccc = vbCrLf & "Account Code:<b>'" & LastAccountCode & "'</b>"
            ' TransActivity is rebuilt to wrap the errors, earlier activity and machine details;
            ' the <b> tags are kept for the HTML mail.
            TransActivity = "================ ERROR ================" & vbCrLf &
                                  TransError & vbCrLf & vbCrLf & vbCrLf &
                                  "================ OTHER INFO ================" & vbCrLf &
                      TransActivity & vbCrLf & vbCrLf & vbCrLf &
                      "================ CUMPUTER INFO ================" & vbCrLf &
        "Time:<b>" & Now() & "</b>" & vbCrLf &
        "Computer:<b>" & My.Computer.Name & "</b>" & vbCrLf &
        "User:<b>" & Environment.UserName & "</b>" & LastAccc & vbCrLf &
        "Error In File:<b>'" & My.Computer.FileSystem.GetName(FileName) & "'</b>" & vbCrLf &
        "Moved to FAILED folder:" & vbCrLf &
        "<b>" & SystemSettings.Paths.FailedXML & vbCrLf & "</b>" &
        "This can be manually edited and resubmitted." & vbCrLf &
        "see http://www.vendor-docs.example/XMLUserGuide"

            ' The mail is sent as HTML, so CRLF is turned into <br>.
            If SystemSettings.GeneralSetting.send_errors <> "" Then Tools.Mail.SendMailDirect("XML eGateway:Error " & email_errors_id, TransActivity.Replace(vbCrLf, "<br>"), SystemSettings.GeneralSetting.send_errors, True, "User", "")

            Dim stt As String = ""

            ' move file to failed folder

            Tools.file.ReadFileToText(FileName, stt)

            ' if there is a error message remove it

            If stt.Contains("<!--importInfo") Then
                ' Removes notes left by an earlier failed import, so a resubmitted file does not
                ' pile up several importInfo blocks.
                Tools.Tags.ReplaceSectionBetweenTags(stt, "<!--importInfo", "importInfo-->", "", True)
            End If

            ' Bold markup is stripped only after the mail has gone, so the mail keeps it and later
            ' uses of TransActivity don't.
            TransActivity = TransActivity.Replace("<b>", "")
            TransActivity = TransActivity.Replace("</b>", "")
            ' Notes go in as an XML comment after every root tag (settings.XMLrecordName, e.g.
            ' "<sage50Data>"); a file without that tag is written back with no notes.
            stt = stt.Replace("<" & settings.XMLrecordName & ">", "<" & settings.XMLrecordName & ">" & vbCrLf & "<!--importInfo" & vbCrLf & Status.getTransactionInfo() & vbCrLf & vbCrLf & "importInfo-->")

            Dim FailedFileName As String = SystemSettings.Paths.FailedXML & "\" & My.Computer.FileSystem.GetName(FileName)
            ' With LeaveImportedFiles the notes are written back into the original file in place;
            ' otherwise an older failed copy is deleted first and the original is removed after
            ' writing.
            If Not SystemSettings.GeneralSetting.LeaveImportedFiles Then
                If My.Computer.FileSystem.FileExists(FailedFileName) Then My.Computer.FileSystem.DeleteFile(FailedFileName)
            Else
                FailedFileName = FileName
            End If

            Tools.file.WriteTextToFile(FailedFileName, stt, -1, -1)

            If Not SystemSettings.GeneralSetting.LeaveImportedFiles Then If My.Computer.FileSystem.FileExists(FileName) Then My.Computer.FileSystem.DeleteFile(FileName)
        End If
        ' The debug dump runs before the reset so that it still holds this transaction's buffers.
        dumpToTestLog()

        resetTransaction()
    End Sub

    Public Sub LogAndRecordErrorMessage(Text As String, Optional ExtraInfo As String = "")

        Dim st As String = ""
        ' The line suffix appears only while lines are being counted, e.g. 3 gives " at
        ' Transaction line No 3".
        If LineCountIfProcessingLines > 0 Then st = " at Transaction line No " & LineCountIfProcessingLines
        ' Errors add up in TransError, so several errors in one transaction all appear in the
        ' report.
        TransError &= "Error:<b>" & Text & "</b>" & vbCrLf &
            "At position:" & LastErrorPosition & " " & LastErrorPosition2 & st & vbCrLf & ExtraInfo
        If LastFieldNameProcessed <> "" Then TransError &= "Last field set <b>" & LastFieldNameProcessed & "</b>"
        ' The field text is added to this entry's position only; LastErrorPosition is left as is.
        Dim position As String = LastErrorPosition & " " & LastErrorPosition2
        If LastFieldNameProcessed <> "" Then position = position & " Last field set " & LastFieldNameProcessed
        Tools.logs.LogToFile("Error", Text, position, My.Computer.FileSystem.GetName(Filename), ExtraInfo, "", "", "", "", "", "", "", 1024000L, -1)
        main.LogToStatus("Error:" & Text & " at position:" & position, 0)
        ' A non-zero ErrorCount is what makes EndTransaction treat the file as failed.
        ErrorCount += 1
    End Sub
    Public Sub LogAndRecordWarningMessage(Text As String)
        Dim st As String = ""
        If LineCountIfProcessingLines > 0 Then st = " at Transaction line No " & LineCountIfProcessingLines
        Tools.logs.LogToFile("Warning", Text, LastErrorPosition & st, Filename, "", "", "", "", "", "", "", "", 1024000L, -1)
        main.LogToStatus("Warning:" & Text, 0)
        WarningCount += 1
        ' Warnings are added to TransActivity even when logTransActivity is false, unlike activity
        ' messages.
        TransActivity &= "Warning:" & Text & vbCrLf
    End Sub
    Public Sub LogAndRecordActivityMessage(Text As String)
        Dim st As String = ""
        If LineCountIfProcessingLines > 0 Then st = " at Transaction line No " & LineCountIfProcessingLines
        Tools.logs.LogToFile("Activity", Text, LastErrorPosition & st, "", "", "", "", "", "", "", "", "", 1024000L, -1)
        main.LogToStatus(Text, 0)
        If logTransActivity Then TransActivity &= "Activity:" & Text & vbCrLf
    End Sub
    Public Sub LogToTransactionLog(text As String, Optional andStatusAsWell As Boolean = False)
        ' With andStatusAsWell during a transaction, the text goes in twice: once as is and once
        ' with an "Activity:" prefix.
        TransActivity &= text & vbCrLf
        If andStatusAsWell Then LogAndRecordActivityMessage(text)
    End Sub

    Public Sub AddToTransactionLog(text As String)
        AddToTransactionLogSt &= text
        ' In debug mode, each append rewrites test.log with the full detailed log.
        dumpToTestLog()
    End Sub
    Public Sub TransactionHasErrorsSoLog()

        ' The name is timestamped to the second, so two calls within the same second target the
        ' same file.
        Dim LogFileToCreate As String = SystemSettings.Paths.LogDirectory & "\L_" & Format(Now(), "yyyy_MM_dd_HH_mm_ss") & ".log"
        ' its going into a dated and time log and if send error is enabled then logged and sent as an email
        Dim ss As String = GetDetailedLog() ' add to the log
        Tools.file.WriteTextToFile(LogFileToCreate, ss, -1, -1)

        ' This mail is sent with the HTML flag off, so the plain detailed log is mailed as is.
        If SystemSettings.GeneralSetting.send_errors <> "" Then Tools.Mail.SendMailDirect("XML eGateway:Error " & email_errors_id, ss, SystemSettings.GeneralSetting.send_errors, False, "XML eGateway", "")

    End Sub
    Private Function GetDetailedLog() As String

        Dim ss As String = AddToTransactionLogSt & xml
        ss = "This XML file has been moved to '" & SystemSettings.Paths.FailedXML & "' please rectify" & vbCrLf & vbCrLf & ss

        ' Activity shows up only where the "_activty_" marker exists; without it TransActivity is
        ' left out of the detailed log.
        ss = ss.Replace("_activty_", vbCrLf & vbCrLf & "================#### Activity and Errors Log ####=====================" & vbCrLf & TransActivity & vbCrLf & vbCrLf)


        ' When errors are mailed and mail import is on, the resubmit instruction is put above the
        ' failed-folder line.
        If SystemSettings.GeneralSetting.send_errors <> "" And SystemSettings.ImportFromMail.bymail_do_every_x_mins <> 0 Then
            ss = "or resent the XML, at bottom of this email to '" & SystemSettings.ImportFromMail.bymail_username & "' please recitify" & vbCrLf & vbCrLf & ss
        End If

        Return ss
    End Function
    Public Sub GetXmlContentsToFile(FileName2 As String)
        Filename = FileName2
        Tools.file.ReadFileToText(Filename, xml)

        Dim sEMAIL As String = "XML submitted in file " & Filename & vbCrLf
        ' The separator line names the mail import account only when periodic mail import is
        ' enabled.
        If SystemSettings.ImportFromMail.bymail_do_every_x_mins <> 0 Then
            sEMAIL = sEMAIL & "================== XML resubmit to '" & SystemSettings.ImportFromMail.bymail_username & "'=======================" & vbCrLf
        Else
            sEMAIL = sEMAIL & "==================================================================================" & vbCrLf
        End If
        xml = sEMAIL & xml

    End Sub
    Public Sub dumpToTestLog()
        ' Only in debug mode; every call writes to the same test.log path.
        If SystemSettings.GeneralSetting.DebugMode = True Then
            Dim LogFileToCreate As String = SystemSettings.Paths.LogDirectory & "\test.log"
            Dim ss As String = GetDetailedLog() ' add to the log
            Tools.file.WriteTextToFile(LogFileToCreate, ss, -1, -1)
        End If
    End Sub
End Class
