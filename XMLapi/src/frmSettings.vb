Public Class frmSettings
    ''' <summary>
    ''' Result read after the form closes: Button4 sets it to "Cancel", and Button3 sets it to "OK"
    ''' only after every check passes. Closing the form any other way leaves it as "".
    ''' </summary>
    Public ret As String = ""
    ''' <summary>
    ''' Read only in the Load handler. When AccountsAppID is "50" and this is True, the registration
    ''' box shows "Initial setup" and Button8 and Button9 are hidden instead of the licence text
    ''' being built.
    ''' </summary>
    Public onStartUp As Boolean = False

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Controls are filled from the stored settings before any early exit below, so every
        ' accounts type opens with the saved values shown.
        saveAndLoad(False)
        Me.Text = "Import System Settings V" + Globals.Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".")

        ' Only AccountsAppID "50" gets past this block. "200STD", "200EXT" and any other value
        ' leave the login labels and fields at their designer visibility.
        Select Case Globals.settings.AccountsAppID
            Case "200STD", "200EXT"
                Exit Sub
            Case "50"
                ' continue below
            Case Else
                Exit Sub
        End Select

        Label47.Visible = True
        Label48.Visible = True
        Label49.Visible = True
        txtUserName.Visible = True
        txtPassword.Visible = True

        If onStartUp = True Then
            Me.txtRegistration.Text = "Initial setup"
            Button8.Visible = False
            Button9.Visible = False
        Else
            doRegText(False)
        End If

    End Sub
    ''' <summary>
    ''' Cancel closes without calling saveAndLoad(True), so any edits made on screen are dropped and
    ''' the stored settings stay as loaded.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ret = "Cancel"
        Me.Close()
    End Sub

    ''' <summary>
    ''' The checks run in order: company, then import directory, then for "50" only, user name and
    ''' password. The first failure shows a message and returns, leaving the form open and ret
    ''' unchanged. "200STD", "200EXT" and other ids skip the credential checks.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        If txtCompany.Text = "" Then
            MsgBox("Please select a Sage Company.", vbCritical, Globals.ApplicationName)
            Exit Sub
        End If

        If XMLFilePath.Text = "" Then
            MsgBox("Please select Import Directory.", vbCritical, Globals.ApplicationName)
            Exit Sub
        End If

        Select Case Globals.settings.AccountsAppID
            Case "200STD", "200EXT"
                ' continue below
            Case "50"
                If txtUserName.Text = "" Then
                    MsgBox("Please enter a Sage 50 Username.", vbCritical, Globals.ApplicationName)
                    MsgBox("IT IS VERY IMPORTANT that you setup a specific user, in ALL sage 50 companies called PT1 for WelneNex XML API to use, if not you WILL have grief!." + vbCrLf + vbCrLf + "And no one ELSE use this user login.", vbCritical, Globals.ApplicationName)
                    Exit Sub
                End If
                If txtPassword.Text = "" Then
                    MsgBox("Please enter a Password.", vbCritical, Globals.ApplicationName)
                    Exit Sub
                End If
            Case Else
                ' continue below
        End Select

        ' Settings are only written and the form closed once every check for the current accounts
        ' type has passed.
        ret = "OK"
        saveAndLoad(True)
        Me.Close()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        testImapi()
    End Sub

    ''' <summary>
    ''' The on-screen SFTP values are saved first, so the test run uses them rather than the
    ''' previously stored ones. A non-zero result from getSFTPFiles counts as a completed run and
    ''' zero as a failure. The cursor is reset in both branches before the message box appears.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        saveAndLoad(True)
        Me.Cursor = Cursors.WaitCursor

        If getSFTPFiles(True) <> 0 Then
            Me.Cursor = Cursors.Default
            MsgBox("Run OK but check results")
        Else
            Me.Cursor = Cursors.Default
            MsgBox("Run Failed")
        End If

    End Sub

    ''' <summary>
    ''' One routine serves both directions. With saveFlg True each control's value goes to its
    ''' settings field; with False each settings field is shown in its control. Because both
    ''' directions share one call list, a new setting needs only one line here to be both loaded and
    ''' saved.
    ''' </summary>
    Public Sub saveAndLoad(saveFlg As Boolean)

        ' The DebugMode checkbox is shown only on a development machine. This runs on every call,
        ' whether loading or saving.
        If Globals.runningOnDevMachine Then
            DebugMode.Visible = True
        Else
            DebugMode.Visible = False
        End If

        ' GeneralSetting.UserName and Password are bound to txtUserName and txtPassword. The
        ' ImportFromSFTP fields of the same names below are bound to SFTPUserName and
        ' SFTPPassword, so the two pairs stay separate.
        With Globals.SystemSettings.GeneralSetting
            Globals.SystemSettings.setGetAttribute(saveFlg, .CompanyCode, txtCompany)
            Globals.SystemSettings.setGetAttribute(saveFlg, .UserName, txtUserName)
            Globals.SystemSettings.setGetAttribute(saveFlg, .Password, txtPassword)

            Globals.SystemSettings.setGetAttribute(saveFlg, .XMLFilePath, XMLFilePath)
            Globals.SystemSettings.setGetAttribute(saveFlg, .close_between_hour_start, Me.close_between_hour_start)
            Globals.SystemSettings.setGetAttribute(saveFlg, .close_between_hour_end, Me.close_between_hour_end)

            Globals.SystemSettings.setGetAttribute(saveFlg, .send_errors, Me.send_errors)
            Globals.SystemSettings.setGetAttribute(saveFlg, .ImportAutomatically, Me.ImportAutomatically)

            Globals.SystemSettings.setGetAttribute(saveFlg, .DeleteImportedFiles, Me.DeleteImportedFiles)
            Globals.SystemSettings.setGetAttribute(saveFlg, .LeaveImportedFiles, LeaveImportedFiles)
            Globals.SystemSettings.setGetAttribute(saveFlg, .DebugMode, DebugMode)
            Globals.SystemSettings.setGetAttribute(saveFlg, .ImportedConformation, Me.ImportedConformationChk)

            Globals.SystemSettings.setGetAttribute(saveFlg, .Tock_email_company_id, Me.txtemail_company_id)
            Globals.SystemSettings.setGetAttribute(saveFlg, .Tock_email_product_id, Me.txtemail_product_id)

            Globals.SystemSettings.setGetAttribute(saveFlg, .cacheXmins, Me.cacheXmins)
        End With

        With Globals.SystemSettings.ImportFromMail
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_do_every_x_mins, Me.bymail_do_every_x_mins)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_incoming_server, Me.bymail_incoming_server)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_incoming_port, Me.bymail_incoming_port)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_folder, Me.bymail_folder)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_username, Me.bymail_username)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_password, Me.bymail_password)
            Globals.SystemSettings.setGetAttribute(saveFlg, .bymail_delete_message, Me.bymail_delete_message)
        End With

        With Globals.SystemSettings.ImportFromSFTP
            Globals.SystemSettings.setGetAttribute(saveFlg, .do_every_x_mins, Me.do_every_x_mins)
            Globals.SystemSettings.setGetAttribute(saveFlg, .HostName, Me.HostName)
            Globals.SystemSettings.setGetAttribute(saveFlg, .Port, Me.Port)
            Globals.SystemSettings.setGetAttribute(saveFlg, .UserName, Me.SFTPUserName)
            Globals.SystemSettings.setGetAttribute(saveFlg, .Password, Me.SFTPPassword)
            Globals.SystemSettings.setGetAttribute(saveFlg, .folder, Me.SFTPfolder)
            Globals.SystemSettings.setGetAttribute(saveFlg, .useSSH, Me.CheckBoxSSH)
        End With


        ' The settings are persisted only when saving. After that, the online accounts object is
        ' initialised again for "200STD" (last argument False) or "200EXT" (True), using the cache
        ' directory and the cacheXmins value just stored. Other ids are not initialised again.
        If saveFlg = True Then
            Globals.SystemSettings.save()

            Select Case Globals.settings.AccountsAppID
                Case "200STD"
                    Globals.sageOnLine.initialise(Globals.ApplicationName, Globals.SystemSettings.Paths.cacheDirectory, Globals.SystemSettings.GeneralSetting.cacheXmins, False)

                Case "200EXT"
                    Globals.sageOnLine.initialise(Globals.ApplicationName, Globals.SystemSettings.Paths.cacheDirectory, Globals.SystemSettings.GeneralSetting.cacheXmins, True)


                Case Else
                    ' do nothing yet

            End Select

        End If

    End Sub
    ''' <summary>
    ''' Saving first means the test message goes to the send_errors address currently on screen.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        saveAndLoad(True)
        testSendEmail()
    End Sub

    ''' <summary>
    ''' The company picker used depends on AccountsAppID. Ids other than the four handled do
    ''' nothing. The Catch calls Me.Show() so the form reappears if an exception is thrown while it
    ''' is hidden behind the picker.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Try

            ' For "200STD" and "200EXT" the field changes only when no error message comes back
            ' and a company was picked.
            Select Case Globals.settings.AccountsAppID
                Case "200STD", "200EXT"

                    Dim selCompanyName As String = ""
                    Dim selCompanyCode As String = ""
                    Dim selver As String = ""

                    ' ShowCompanySelection hands back name, code and site, so selCompanyName takes the
                    ' name and selCompanyCode the code: the field reads "code, name", and OpenToolkit
                    ' and the export take the code before the comma.
                    Globals.sageOnLine.ShowCompanySelection(selCompanyName, selCompanyCode, selver)
                    If Globals.sageOnLine.getLastErrorMessage <> "" Then
                        MsgBox("Error:" + Globals.sageOnLine.getLastErrorMessage)
                    ElseIf selCompanyCode <> "" Then
                        txtCompany.Text = selCompanyCode + ", " + selCompanyName
                    End If

                ' This form is hidden while the company dialog is open, then shown again. The
                ' field is written as "code, name", as above.
                Case "50"
                    Dim selCompanyName As String = ""
                    Dim selCompanyCode As String = ""
                    Dim selver As String = ""
                    Me.Hide()
                    Dim init As Boolean = False
                    Globals.acc.ShowCompanySelection(selCompanyName, selCompanyCode, selver, init)
                    Me.Show()
                    ' A cancelled selection hands back no code and leaves the field as it was.
                    If selCompanyCode <> "" Then txtCompany.Text = selCompanyCode + ", " + selCompanyName

                Case "200"
                    Dim selCompanyName As String = ""
                    Dim selCompanyCode As String = ""
                    Dim selver As String = ""
                    Me.Hide()
                    Dim init As Boolean = False
                    Globals.acc.ShowCompanySelection(selCompanyName, selCompanyCode, selver, init)
                    Me.Show()
                    ' A cancelled selection hands back no code and leaves the field as it was.
                    If selCompanyCode <> "" Then txtCompany.Text = selCompanyCode + ", " + selCompanyName
            End Select

        Catch ex As Exception
            MsgBox("Error:" + ex.Message)
            Me.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Opens a folder browser for the import directory, which Button3 requires to be non-empty.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim FBD As New System.Windows.Forms.FolderBrowserDialog


        ' From here on, any failing statement is skipped and the next one runs, so a bad path
        ' cannot raise an error out of the click.
        On Error Resume Next

        Dim t As String = ""
        t = XMLFilePath.Text
        ' The trailing backslash is removed before the text is used as the dialog's start path,
        ' e.g. "C:\Imports\" becomes "C:\Imports". The Length > 1 guard leaves a lone "\"
        ' untouched.
        If t.Length > 1 Then
            If t.EndsWith("\") Then
                t = t.Substring(0, t.Length - 1)
            End If
        End If

        ' The existence check uses the unstripped text. If the directory does not exist, the
        ' dialog opens with no preset path.
        If My.Computer.FileSystem.DirectoryExists(XMLFilePath.Text) Then
            FBD.SelectedPath = t
        End If

        ' The dialog result is not checked. On cancel, SelectedPath keeps any preset path, so the
        ' field is rewritten with that same path plus "\". With no preset path, SelectedPath stays
        ' "" and the field is left alone.
        FBD.ShowDialog()

        If FBD.SelectedPath <> "" Then
            ' A backslash is always appended, e.g. "D:\Data" becomes "D:\Data\".
            XMLFilePath.Text = FBD.SelectedPath + "\"
        End If

    End Sub


    Private Sub Label44_Click(sender As Object, e As EventArgs) Handles Label44.Click

    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Globals.registrationV2.openAccountInBrowser()
    End Sub

    ''' <summary>
    ''' IsRegistered's return value is ignored. doRegText then reads the licence summary afterwards
    ''' and shows it both in a message and in the registration box, under a wait cursor.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Me.Cursor = Cursors.WaitCursor
        Globals.registration.IsRegistered()
        doRegText(True)
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds the text in this order: licence summary, a blank line, the application name with " V"
    ''' and the trimmed version, then "for " and the application name. Load calls this with
    ''' showInMessage False, so the text only fills the box.
    ''' </summary>
    Public Sub doRegText(showInMessage As Boolean)

        ' An error in any statement here is skipped, so a failed licence lookup does not stop the
        ' Load handler.
        On Error Resume Next

        Dim lic As String = Globals.registration.getLicenseSummary + vbCrLf + vbCrLf + Globals.ApplicationName + " V" + Globals.Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") + vbCrLf + "for " + Globals.ApplicationName

        If showInMessage = True Then
            MsgBox("License:" + vbCrLf + lic, vbInformation, Globals.ApplicationName)
        End If
        Me.txtRegistration.Text = lic

    End Sub
    ''' <summary>
    ''' The on-screen mail settings are saved before the IMAPI client is built. setSettings then
    ''' receives the five ImportFromMail values in the order server, folder, user name, password,
    ''' port.
    ''' </summary>
    Public Sub testImapi()
        MsgBox("This function will attempt to login and get a few e-mails sitting in the designated e-mail account specified.  The Email account must have IMAPI enabled.")

        saveAndLoad(True)

        main.LogToStatus("Checking mail please wait", 0)
        Dim imapi As New IMAPIclass
        imapi.setSettings(Globals.SystemSettings.ImportFromMail.bymail_incoming_server, Globals.SystemSettings.ImportFromMail.bymail_folder, Globals.SystemSettings.ImportFromMail.bymail_username, Globals.SystemSettings.ImportFromMail.bymail_password, Globals.SystemSettings.ImportFromMail.bymail_incoming_port)
        imapi.readMailTest()
        imapi = Nothing
    End Sub

    ''' <summary>
    ''' The address comes from GeneralSetting.send_errors as currently stored. Button7 saves the
    ''' form just before calling this, so on-screen edits are included.
    ''' </summary>
    Public Sub testSendEmail()

        MsgBox("This will send an e-mail to " + Globals.SystemSettings.GeneralSetting.send_errors + " as specified in system settings <bymail_send_errors> section")

        Dim htmlBody As String = "Test e-mail from XML eGateway"

        ' SendMailDirect's Boolean result alone decides which message is shown.
        If Globals.Tools.Mail.SendMailDirect("XML eGateway:Test email", htmlBody, Globals.SystemSettings.GeneralSetting.send_errors, False, "User", "") Then
            MsgBox("Message sent OK")
        Else
            MsgBox("Message failed, please see logs to view error")
        End If

        ' The check reads Tock_email_company_id from Tools.Internet, not the GeneralSetting field
        ' the form edits. Only when that value is non-empty is TockServer(-1) called, and the
        ' message then quotes Tock_email_if_no_contact_for_x_hours.
        If Globals.Tools.Internet.Tock_email_company_id <> "" Then
            Globals.Tools.Internet.TockServer(-1)
            MsgBox("Three e-mails should be received.  One sent from this software when errors are encountered in this software.  And two from our server, when it detects this software not running for " + Globals.Tools.Internet.Tock_email_if_no_contact_for_x_hours + " hours.", vbInformation)
        Else
            MsgBox("Three e-mails should be received.  One sent from this software when errors are encountered in this software. ", vbInformation)
        End If

    End Sub

    ''' <summary>
    ''' Opens the user guide page in the default browser.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Globals.Tools.Internet.OpenURLInBrowser("http://www.welnenex.example/XML-API/XML-API-for-Sage-50/User-Guide")
    End Sub

    Private Sub bymail_delete_message_CheckedChanged(sender As Object, e As EventArgs) Handles bymail_delete_message.CheckedChanged

    End Sub

    ''' <summary>
    ''' Opens the SFTP section of the user guide in the default browser.
    ''' </summary>
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Globals.Tools.Internet.OpenURLInBrowser("https://www.welnenex.example/XML-API/XML-API-for-Sage-50/User-Guide/SFTP")
    End Sub
End Class
