Imports System.IO
Imports System.Net

''' <summary>
''' Each field and method below is an instance member, so license state lives per object:
''' IsRegistered fills the license fields, and the server calls made later (SendMail,
''' SendAdditionalInfo, ChargeForLicense) read LicenseNo, CompanyName and DONotContactServer from
''' it.
''' </summary>
Public Class norvoTroServer
    Public ProgramName As String
    Public LicenseFilename As String

    ''' <summary>
    ''' Builds the license path as folder &amp; "\" &amp; name &amp; ".lic", so a folder "C:\Data"
    ''' and program "Foo" give "C:\Data\Foo.lic". The first character of this path is later treated
    ''' as the drive letter whose volume label ties the license to the machine.
    ''' </summary>
    Public Sub New(ByVal ProgramName_ As String, LicensePATH_ As String)
        ProgramName = ProgramName_
        LicenseFilename = LicensePATH_ & "\" & ProgramName & ".lic"
    End Sub

    ''' <summary>
    ''' Set to -1 by ReadAnswer when the version stored in the license differs from the running
    ''' version. A nonzero value makes LoadLicense call the server instead of taking the seven-day
    ''' shortcut.
    ''' </summary>
    Private ReadCauseSettingsHaveChanged As Integer '=-1 if true

    Public Tock_email_company_id As String
    Public Tock_email_product_id As String


    Public Enum MailTypes
        ErrorMail = 0
        WarningMail = 1
        GardetiaMail = 2
        SimpleSend = 3
    End Enum

    ''' <summary>
    ''' Returns True only when the server's reply holds &lt;Confirm&gt;Yes&lt;/Confirm&gt;. Runtime
    ''' errors, a "TimeOut" reply, and the not-connected case all end at err1 with False.
    ''' </summary>
    Public Function SendMail(MailType As MailTypes, ToAddr As String, Subject As String, Body As String, Optional SecretEmailFlg As Integer = 0, Optional OnlySendIfConnected As Integer = 0) As Boolean
        On Error GoTo err1
        ' With OnlySendIfConnected nonzero, a license that forbids server contact makes the call
        ' return False before anything is sent.
        If OnlySendIfConnected Then
            If DONotContactServer Then
                GoTo err1
            End If
        End If
        SendMail = False
        ' Line breaks become "_NL", and "&" and "?" are replaced before the whole parameter string
        ' is escaped.
        Body = Replace(Body, vbCrLf, "_NL")
        Body = Replace(Body, "&", " and ")
        Body = Replace(Body, "?", " ")
        Dim Url As String, Response As String
        Url = "http://www.licensing-server.example/ZServerSendMail.aspx"
        ' The fields are joined with "|" in this fixed order: company (first 50 characters),
        ' license number, version, mail type, recipient, program, subject, computer name, body.
        ' Escaping the whole string keeps the pipes and text inside the single parm value.
        Url = Url & "?parm=" & Uri.EscapeDataString(Left(CompanyName, 50) & "|" & LicenseNo & "|" & Application.ProductVersion & "|" & MailType & "|" & ToAddr & "|" & ProgramName & "|" & Subject & "|" & My.Computer.Name & "|" & Body)


        ' The URL is cut to 2048 characters, so a long body loses its tail instead of failing.
        Response = GetURL(Left(Url, 2048))
        If Response = "TimeOut" Then GoTo err1
        ' Spaces are added around the response because HTMLGetSection ignores a tag at the very
        ' first position.
        Dim answer As String = HTMLGetSection("<Confirm>", " " + Response + " ", "</Confirm>")
        If answer = "Yes" Then Return True
        ' A nonzero SecretEmailFlg suppresses the error log. Either way the function then returns
        ' False.
        If Not SecretEmailFlg Then
            Tools.logs.logErrorMessage("Could not e-mail ", Subject + " " + Body)
        End If
        Exit Function
err1:
        SendMail = False
    End Function
    ''' <summary>
    ''' Any exception is returned as the text "ERROR:" plus its message rather than raised. Callers
    ''' must therefore inspect the text: ReadAnswer rejects it because it has no &lt;License&gt; or
    ''' &lt;Message&gt; tag.
    ''' </summary>
    Public Function GetURL(ByVal strUrl As String) As String
        Dim strBuf As String

        Dim Request As HttpWebRequest
        Dim Response As HttpWebResponse
        Dim Reader As StreamReader
        Try
            Request = CType(WebRequest.Create((Tools.Text.StripHidden(strUrl, 0))), HttpWebRequest)
            'Read the reply 
            Response = CType(Request.GetResponse(), HttpWebResponse)
            Reader = New StreamReader(Response.GetResponseStream())
            strBuf = Reader.ReadToEnd()
            Reader.Close()
            Return strBuf
        Catch ex As Exception
            Return "ERROR:" & ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns the text between AttributeName and the next ToEndChr, or the rest of the string when
    ''' ToEndChr is absent. It returns "" when the tag is missing or starts at position 1. Example:
    ''' " &lt;Confirm&gt;Yes&lt;/Confirm&gt; " gives p = 2 + 9 - 1 = 10, the tail
    ''' "Yes&lt;/Confirm&gt; ", q = 4, and the result "Yes".
    ''' </summary>
    Private Function HTMLGetSection(ByVal AttributeName As String, ByVal html As String, Optional ByVal ToEndChr As String = """", Optional ByVal ConsumeHTMLBefore As Integer = 0) As String
        Dim p As Long, q As Long
        HTMLGetSection = ""
        If html = "" Then Exit Function
        p = InStr(html, AttributeName) + Len(AttributeName) - 1

        ' A tag that is missing gives p = Len - 1 and a tag at position 1 gives p = Len, so both
        ' fail this test. That is why callers pad the text with a leading space.
        If p > Len(AttributeName) Then
            HTMLGetSection = Right(html, Len(html) - p)
            q = InStr(HTMLGetSection, ToEndChr)
            If q > 0 Then HTMLGetSection = Left(HTMLGetSection, q - 1)
            If ConsumeHTMLBefore Then
                html = Right(html, Len(html) - (p + (q - 1) + Len(ToEndChr)))
            End If
        End If
    End Function

    Public CompanyName As String 'taken from registration file
    Public LicenseGUID As String
    Private UniqueName As String 'set once installed, cant copy registration file to another PC
    Public ExpiresOn As DateTime
    Public LicenseNo As String
    Dim RegistrationOK As Boolean
    Private DONotContactServer As Boolean
    Public SummaryOfRegistration As String
    Public OnDemo As Boolean

    ''' <summary>
    ''' Returns True only when the server renewal succeeds and the license was saved; otherwise it
    ''' keeps the default False.
    ''' </summary>
    Public Function RegistrationUpgrade() As Boolean
        If RenewWithServer() Then
            RegistrationUpgrade = True 'no need to re-reg
        End If
    End Function

    ''' <summary>
    ''' Filled, in this order, from the decrypted license fields in ReadAnswer.
    ''' </summary>
    Public Flag1 As Boolean, Flag2 As Boolean, Flag3 As Boolean, Flag4 As Boolean, Flag5 As Boolean 'up to 5 yes/no's
    Public No1 As Long, No2 As Long, No3 As Long, No4 As Long, No5 As Long 'upto 5 numbers (can hold some quite large numbers without overflow
    Public String1 As String, String2 As String, String3 As String, String4 As String, String5 As String 'upto 5 strings

    ''' <summary>
    ''' Holds the text that saveLicense writes to disk. That is the clipboard text, the file
    ''' contents, or the full server response. GetRegistrationFromServer sends back its
    ''' &lt;License&gt; section on renewal.
    ''' </summary>
    Private Rawlicensedata As String 'when we phone check, we also request more registration information, to whack it in this one then
    ''' <summary>
    ''' Set True by ReadAnswer when the license names another program, so IsRegistered returns
    ''' without showing the demo message.
    ''' </summary>
    Private CancelEveryThing 'signals to quit APplication

    'if called with CannotTalkToServerDays set, then if cant talk to server for this time (-ve number), then they will become unregstered
    Public AdditionalInfo As String 'used to monitor which parts of the software are being used
    ''' <summary>
    ''' Returns RegistrationOK after either a first-run registration or loading the saved license,
    ''' and may show the demo message. CannotTalkToServerDays is passed to LoadLicense as a negative
    ''' day offset. With the default -15, a license file last written more than 15 days ago makes
    ''' the load fail.
    ''' </summary>
    Public Function IsRegistered(Optional ByVal CannotTalkToServerDays As Long = -15, Optional ByVal ONDemoMessage As String = "") As Boolean 'returns OnDemo as well
        Dim ManualUnlock As Integer
        On Error GoTo err1

        IsRegistered = False
        CancelEveryThing = False

        Dim str As String = Clipboard.GetText

        'check to see if rego file is in clipboard
        If Left(str, 9) = "<Details>" Then
            Rawlicensedata = str
            saveLicense()
            ManualUnlock = True
        End If


        'fist check to see if license file is there
        If Not My.Computer.FileSystem.FileExists(LicenseFilename) Then
            'if not, then we assume first run

            Dim UniqueBasis As String

            UniqueBasis = ""

            LastErrorPosition = "IsRegistered:Get Name"

            ' The encrypted volume label of the license drive is placed on the clipboard as the
            ' machine's unique ID, ready to be passed on for a manual unlock.
            UniqueBasis = Tools.Encript.Encript(GetDriveName(LicenseFilename))
            Clipboard.SetText(ProgramName + " Unique ID:" + vbCrLf + UniqueBasis)

            Dim a As New frmNorvoTroServerRegisteration
            With a
                a.Text = My.Application.Info.Title + " : Gardetia Software Registration"
                a.ShowDialog()
                ' Runs after the modal dialog closes, sending the typed company and contact
                ' details to OpenANewLicense.
                IsRegistered = OpenANewLicense(.InpCompany.Text, .InpCustomerName.Text, .InpEmail.Text, .InpPhone.Text)
            End With

        Else
            'load license from file
            If LoadLicense(CannotTalkToServerDays) Then IsRegistered = RegistrationOK 'may download license file

            ' ManualUnlock holds True as -1, so this And is nonzero only when both the clipboard
            ' unlock and the registration succeeded.
            If ManualUnlock And IsRegistered Then
                MsgBox("Manual unlock accepted for:'" + CompanyName + "' " + SummaryOfRegistration, vbInformation, ProgramName + " MANUAL UNLOCK CODE")
            End If
            If CancelEveryThing Then
                Exit Function
            End If


        End If

        If ONDemoMessage = "" Then
            ONDemoMessage = "Please phone Gardetia on 01632 960000 to register this software (License:_LICENSENO_ expires on _EXPIRESON_), else it will be demo mode."
        End If
        ' The placeholders are filled from the loaded license, for example "_EXPIRESON_" becomes
        ' text such as "Mon 05 Mar".
        ONDemoMessage = ONDemoMessage.Replace("_LICENSENO_", LicenseNo)
        ONDemoMessage = ONDemoMessage.Replace("_EXPIRESON_", Format(ExpiresOn, "ddd dd MMM"))
        If OnDemo Then MsgBox(ONDemoMessage, vbInformation, My.Application.Info.Title + " : Registration")
Err0:
        Exit Function
' Logs the error and shows the last position marker, then resumes at Err0. The function returns
' whatever IsRegistered held when the error happened, which is False unless it had already been
' set.
err1:
        Tools.logs.logErrorMessage()
        MsgBox("Err : " + Err.Number.ToString + vbNewLine + Err.ToString +
                       vbNewLine + vbNewLine + vbNewLine +
                       "At position : " + LastErrorPosition, MsgBoxStyle.Critical, ApplicationName)

        Resume Err0
    End Function

    Private Sub KillLiciense()
        On Error Resume Next
        Kill(LicenseFilename)
    End Sub
    ''' <summary>
    ''' Returns True unless the installation moved, contact with the server is disabled, or the file
    ''' was last rewritten before the CannotTalkToServerDays limit.
    ''' </summary>
    Private Function LoadLicense(ByVal CannotTalkToServerDays As Long)
        'load license from file
        LastErrorPosition = "IsRegistered:LoadLicense"
        LoadLicense = True
        If (Tools.file.ReadFileToText(LicenseFilename, Rawlicensedata)) Then
            ' ReadFormFileFlg True keeps the server-error dialogs and server messages from showing
            ' for a stored license.
            ReadAnswer(Rawlicensedata, True, "Loaded form File")

            'check if moved from one (exchangable cartidges USB disk, or another PC)
            LastErrorPosition = "IsRegistered: LoadLicense stage 1"
            ' The check runs only when the license carries a unique name. A different volume label
            ' on the license drive deletes the license file and ends the whole process with End.
            If (UCase(GetDriveName(Left(LicenseFilename, 1))) <> UCase(UniqueName)) And (UniqueName <> "") Then
                LastErrorPosition = "IsRegistered:LoadLicense stage 2"
                MsgBox("This installation has been moved!  Please re-register.", MsgBoxStyle.OkOnly, My.Application.Info.Title + " : Registration")
                KillLiciense()
                LoadLicense = False
                MsgBox("Please start the program again to reregister software.", MsgBoxStyle.OkOnly, My.Application.Info.Title + " : Registration")
                End
            End If

            LastErrorPosition = "IsRegistered:LoadLicense stage 3"

            ' A license that disables server contact skips the checks below and returns False.
            If Not DONotContactServer Then
                LastErrorPosition = "IsRegistered:LoadLicense stage 4"
                'check last attempt to talk to server
                Dim FF As System.IO.FileInfo
                FF = My.Computer.FileSystem.GetFileInfo(LicenseFilename)
                LastErrorPosition = "IsRegistered:LoadLicense2"

                ' The server call is skipped only when all of these hold: the license has not
                ' expired, it is not a demo, Alt is not held, the version has not changed, and the
                ' file was accessed within the last seven days. Holding Alt forces a renewal.
                If ExpiresOn >= Now Then
                    'no need to talk to server if ON DEMO MODE since it will not have a expiry date!
                    If (Not OnDemo) Then

                        If Not My.Computer.Keyboard.AltKeyDown Then
                            If ReadCauseSettingsHaveChanged Then ReadCauseSettingsHaveChanged = -1 : GoTo CausedReadOveride
                            If FF.LastAccessTime >= DateAdd("D", -7, Now) Then GoTo SkipServerCheck
CausedReadOveride:
                        End If
                    End If
                End If

                'call server
                RenewWithServer()

                LastErrorPosition = "IsRegistered:LoadLicense3"
                ' Example: a file written 20 days ago fails the default -15 limit.
                If FF.LastWriteTime < DateAdd("D", CannotTalkToServerDays, Now) Then
                    'too long timelapse since talking to server when licence is nearly up
                    'therefore FAIL flying
                    LoadLicense = False
                End If

            Else
                LoadLicense = False
            End If


SkipServerCheck:
        End If
    End Function

    ''' <summary>
    ''' Returns False on an empty response or an unreadable answer. It saves the full response only
    ''' when the server granted a registration.
    ''' </summary>
    Private Function OpenANewLicense(ByVal InputName As String, ByVal InpCustomerName As String, ByVal InpEmail As String, InpPhone As String) As Boolean

        LastErrorPosition = "IsRegistered:OpenANewLicense"
        Dim data As String

        Dim calledURL As String = ""
        ' Only the company name and contact details are filled in; the empty second argument sends
        ' no usage info.
        data = GetRegistrationFromServer(InputName, "", InpCustomerName, InpEmail, InpPhone, calledURL)

        If data <> "" Then
            If Not ReadAnswer(data, False, calledURL) Then
                OpenANewLicense = False
                Exit Function
            End If
            Rawlicensedata = data
            OpenANewLicense = RegistrationOK
            If RegistrationOK Then saveLicense() 'only save licence if was successful
        Else
            MsgBox("Got no response from License server!!! (Is it blocked by firewall ????)", MsgBoxStyle.OkOnly, My.Application.Info.Title + " : Registration")
        End If
    End Function

    ''' <summary>
    ''' Sends no company or contact details, so the server can only go by the license number and
    ''' license block taken from the current state. Saves the file only on success.
    ''' </summary>
    Private Function RenewWithServer() As Boolean
        LastErrorPosition = "IsRegistered:RenewWithServer"
        Dim data As String, calledURL As String

        data = GetRegistrationFromServer("", "", "", "", "", calledURL)
        If data <> "" Then
            If Not ReadAnswer(data, False, calledURL) Then
                RenewWithServer = False : Exit Function
            End If
            Rawlicensedata = data
            RenewWithServer = RegistrationOK
            If RegistrationOK Then saveLicense() 'only save if renewing OK
        End If
    End Function

    ''' <summary>
    ''' Writes the text passed in from Rawlicensedata. Callers set that to the full server response,
    ''' so the &lt;License&gt; section can be extracted again on the next load.
    ''' </summary>
    Private Sub saveLicense()
        Tools.file.WriteTextToFile(LicenseFilename, Rawlicensedata, True, True)
    End Sub

    ''' <summary>
    ''' Returns False for a response with neither tag, for an &lt;EsciMo&gt; or &lt;Message&gt;
    ''' response, or for a program-name mismatch. It returns True both for a parsed license and for
    ''' a response that has no &lt;License&gt; content and no message, in which case RegistrationOK
    ''' stays False.
    ''' </summary>
    Private Function ReadAnswer(ByVal data As String, ByVal ReadFormFileFlg As Integer, ByVal CalledURL As String)
        ReadAnswer = False
        RegistrationOK = False
        LastErrorPosition = "IsRegistered:ReadAnswer"
        If InStr(data, "<License>") = 0 And InStr(data, "<Message>") = 0 Then
            ' The called URL and the raw reply go to the clipboard so the message below can point
            ' the user at them.
            Clipboard.SetText(CalledURL + vbCrLf + "Response:" + vbCrLf + data)
            If ReadFormFileFlg Then
                MsgBox("Error getting registration from file!", MsgBoxStyle.Critical, ProgramName)
            Else
                MsgBox("Error getting registration from server!", MsgBoxStyle.Critical, ProgramName)
                MsgBox("This program needs to talk to 'http://www.licensing-server.example' for registration purposes." & vbCrLf & vbCrLf & "Please Try:" & vbCrLf & "  1) Rebooting the machine" & vbCrLf & "  2) Unblock any restrictions to this web site.   You may need YOUR system administrator to do this!" & vbCrLf & "  3) The answer (XML/HTML) from the server is on clipboard for further analysis" & vbCrLf, MsgBoxStyle.Critical, ProgramName)
            End If

        Else
            Dim data2 As String
            data2 = HTMLGetSection("<License>", " " + data + " ", "</License>")

            LastErrorPosition = "IsRegistered:ReadAnswer 2"
            ' An empty <License> section is treated as a server message rather than a license.
            If data2 = "" Then

                OnDemo = False

                LastErrorPosition = "IsRegistered:ReadAnswer 3"
                If HTMLGetSection("<EsciMo>", " " + data + " ", "</EsciMo>") <> "" Then
                    If Not ReadFormFileFlg Then MsgBox(HTMLGetSection("<Message>", " " + data + " ", "</Message>"), MsgBoxStyle.Critical, ProgramName)
                    Exit Function
                Else
                    ' A <ShowHowToDelete> tag deletes the local license file, and processing then
                    ' goes on to any <Message>.
                    If HTMLGetSection("<ShowHowToDelete>", " " + data + " ", "</ShowHowToDelete>") <> "" Then
                        KillLiciense()
                    End If

                    Dim aa As String
                    aa = HTMLGetSection("<Message>", " " + data + " ", "</Message>")
                    If aa <> "" Then
                        MsgBox(aa, MsgBoxStyle.Information, "Registration") 'handle all.. msgs
                        Exit Function
                    End If


                End If

            Else
                'read in the data
                Rawlicensedata = data2
                RegistrationOK = True
                LastErrorPosition = "IsRegistered:ReadAnswer 4"
                Dim q As String
                ' Each identical ExtractCode call takes the next "|" field from q, so this order
                ' is fixed: GUID, number, expiry, company, demo flag, version, five flags, five
                ' numbers, five strings, summary, usage info, then optional no-contact flag,
                ' unique name and program name. Implicit conversions raise on malformed values,
                ' and IsRegistered's handler catches that.
                q = Tools.Encript.Dycript(data2)
                LastErrorPosition = "IsRegistered:ReadAnswer 5"
                LicenseGUID = Tools.Text.ExtractCode(q, 1, "|")
                LicenseNo = Tools.Text.ExtractCode(q, 1, "|")
                ExpiresOn = Tools.Text.ExtractCode(q, 1, "|")
                CompanyName = Tools.Text.ExtractCode(q, 1, "|")
                OnDemo = Tools.Text.ExtractCode(q, 1, "|")

                LastErrorPosition = "IsRegistered:ReadAnswer 6"
                Dim VersionT As Object
                VersionT = Tools.Text.ExtractCode(q, 1, "|")
                If (ApplicationVersion.Replace(".", "_") <> VersionT) Then
                    ReadCauseSettingsHaveChanged = -1
                End If

                LastErrorPosition = "IsRegistered:ReadAnswer 7"
                Flag1 = Tools.Text.ExtractCode(q, 1, "|")
                Flag2 = Tools.Text.ExtractCode(q, 1, "|")
                Flag3 = Tools.Text.ExtractCode(q, 1, "|")
                Flag4 = Tools.Text.ExtractCode(q, 1, "|")
                Flag5 = Tools.Text.ExtractCode(q, 1, "|")
                No1 = Tools.Text.ExtractCode(q, 1, "|")
                No2 = Tools.Text.ExtractCode(q, 1, "|")
                No3 = Tools.Text.ExtractCode(q, 1, "|")
                No4 = Tools.Text.ExtractCode(q, 1, "|")
                No5 = Tools.Text.ExtractCode(q, 1, "|")
                String1 = Tools.Text.ExtractCode(q, 1, "|")
                String2 = Tools.Text.ExtractCode(q, 1, "|")
                String3 = Tools.Text.ExtractCode(q, 1, "|")
                String4 = Tools.Text.ExtractCode(q, 1, "|")
                String5 = Tools.Text.ExtractCode(q, 1, "|")
                SummaryOfRegistration = Tools.Text.ExtractCode(q, 1, "|")

                LastErrorPosition = "IsRegistered:ReadAnswer 8"
                AdditionalInfo = Tools.Text.ExtractCode(q, 1, "|")

                LastErrorPosition = "IsRegistered:ReadAnswer 9"
                ' The last three fields are optional, so shorter license strings still parse.
                If q <> "" Then
                    Dim aa As String
                    aa = Tools.Text.ExtractCode(q, 1, "|")
                    ' Any value starting with "T" or "1", such as "True" or "1", turns off server
                    ' contact.
                    If Left(aa, 1) = "T" Or Left(aa, 1) = "1" Then
                        DONotContactServer = True
                    End If
                End If

                LastErrorPosition = "IsRegistered:ReadAnswer 10"
                If q <> "" Then
                    UniqueName = Tools.Text.ExtractCode(q, 1, "|")
                End If

                LastErrorPosition = "IsRegistered:ReadAnswer 11"
                If q <> "" Then
                    Dim ProgNameOnLicense As String
                    ProgNameOnLicense = Tools.Text.ExtractCode(q, 1, "|")
                    LastErrorPosition = "IsRegistered:ReadAnswer 12"
                    ' A license for another program cancels startup and returns False, leaving
                    ' RegistrationOK False.
                    If ProgNameOnLicense <> ProgramName Then
                        MsgBox("The License is for " + ProgNameOnLicense + " and not for " + ProgramName + "!", MsgBoxStyle.Critical, ProgramName)
                        RegistrationOK = False : CancelEveryThing = True
                        Exit Function
                    End If
                End If

            End If
            LastErrorPosition = "IsRegistered:ReadAnswer 13"
            ReadAnswer = True
        End If
    End Function


    ''' <summary>
    ''' Returns the server text, or "" when the reply is "TimeOut". calledURL receives the truncated
    ''' URL so ReadAnswer can copy it to the clipboard for diagnosis.
    ''' </summary>
    Private Function GetRegistrationFromServer(ByVal InputNameIfNew As String, ByVal AdditionalInfo As String, ByVal InpCustomerName As String, ByVal InpEmail As String, ByVal InpPhone As String, ByRef calledURL As String)
        LastErrorPosition = "IsRegistered:GetRegistrationFromServer 1"
        GetRegistrationFromServer = ""
        Dim encodedRegistration As String
        Dim url As String
        encodedRegistration = GetDriveName(Left(LicenseFilename, 1))
        Dim parameters As String
        Dim a As String
        ' The <License> block is sent back when Rawlicensedata is a full response. Text without
        ' any ">" is sent as it is.
        a = HTMLGetSection("<License>", " " + Rawlicensedata + " ", "</License>")
        If a = "" Then
            If InStr(Rawlicensedata, ">") = 0 Then a = Rawlicensedata
        End If


        LastErrorPosition = "IsRegistered:GetRegistrationFromServer 2"

        url = "http://localhost:2842/regadmin/ZServerRegistration.aspx"
        url = "http://www.licensing-server.example/ZServerRegistration.aspx"


        ' A missing license number is sent as 0.
        If LicenseNo = "" Then LicenseNo = 0

        ' The fields are joined with "|": version with underscores, license number, an empty
        ' field, license block, company name, program, volume label, computer name, usage info,
        ' and then the encrypted customer name, e-mail and phone.
        parameters = My.Application.Info.Version.ToString.Replace(".", "_") & "|" & LicenseNo & "||" & a & "|" & InputNameIfNew & "|" & ProgramName & "|" & encodedRegistration & "|" & My.Computer.Name & "|" & AdditionalInfo _
        & "|" & Tools.Encript.Encript(InpCustomerName) & "|" & Tools.Encript.Encript(InpEmail) & "|" & Tools.Encript.Encript(InpPhone)


        url = url & "?parm=" + parameters

        LastErrorPosition = "IsRegistered:GetRegistrationFromServer 3"
        WaitingMessageShow("Talking to Registration Server")
        ' Same 2048-character cut as the request itself, so the clipboard shows exactly what was
        ' sent.
        calledURL = Left(url, 2048)
        Dim Doc As String
        Doc = GetURL(Left(url, 2048)) 'MSIE8.0 has URL length limit
        WaitingMessageHide()
        If Doc = "TimeOut" Then
            MsgBox("This program needs the internet to access our registration server, please allow access and try again", MsgBoxStyle.Critical, ProgramName)
            Exit Function
        End If

        GetRegistrationFromServer = Doc

    End Function
    ''' <summary>
    ''' Sends only when server contact is allowed and the value has changed. The reply is ignored,
    ''' and AdditionalInfo is updated even if the call failed.
    ''' </summary>
    Public Sub SendAdditionalInfo(ByVal AdditionalInfo2 As String)
        If Not DONotContactServer Then
            If AdditionalInfo <> AdditionalInfo2 Then
                Dim calledurl As String = ""
                GetRegistrationFromServer("", AdditionalInfo2, "", "", "", calledurl)
                AdditionalInfo = AdditionalInfo2
            End If
        End If
    End Sub

    Public Sub WaitingMessageShow(ByVal Title As String, Optional Label As String = "Please wait....")
    End Sub
    Public Sub WaitingMessageHide()
    End Sub

    ''' <summary>
    ''' Only the first character is used, so a full path and a bare letter give the same result. A
    ''' blank label and a drive that is not found both return "UNKOWN".
    ''' </summary>
    Public Function GetDriveName(ByVal DriveLetter As String) As String
        Dim t As String
        t = ""

        Dim drive As String
        drive = Left(DriveLetter, 1) & ":\"
        For Each Item In My.Computer.FileSystem.Drives
            If drive = Item.ToString Then
                t = Item.VolumeLabel
                If t = "" Then t = "UNKOWN"
                Exit For
            End If
        Next


        If t = "" Then
            Return "UNKOWN"
        End If
        GetDriveName = t
    End Function

    ''' <summary>
    ''' Skips the first two characters and takes the server segment up to the next "\". Only a
    ''' server name containing "." is rebuilt with the lowercased part that ExtractCode returns;
    ''' other names come back unchanged.
    ''' </summary>
    Public Function CleanOurDomainNameFromShareName(ByVal ShareName As String)
        Dim t As String
        Dim ShortServerName As String
        t = Right(ShareName, Len(ShareName) - 2)
        ShortServerName = Tools.Text.ExtractCode(t, 1, "\")
        If InStr(ShortServerName, ".") > 0 Then
            Return "\\" + LCase(Tools.Text.ExtractCode(ShortServerName, 0, ".")) + "\" + t
        Else
            Return ShareName
        End If
    End Function

    ''' <summary>
    ''' Opens the payment page with an encrypted parameter. Program "Foo", license "12", UKflag True
    ''' and prefix "V3" encrypt "Foo|12|P|UK|V3|"; without UK the fourth field is empty
    ''' ("Foo|12|P||V3|").
    ''' </summary>
    Public Sub ChargeForLicense(ByVal UKflag As Boolean, ByVal VersionPrefix As String)
        LastErrorPosition = "IsRegistered:GetRegistrationFromServer 2"
        Dim url As String
        url = "http://localhost:2842/regadmin/A2CustomerInterface/PayByE_mail Software.aspx"
        url = "http://www.licensing-server.example/A2CustomerInterface/PayByE_mail Software.aspx"
        Dim Plain As String
        Plain = ProgramName + "|" + LicenseNo + "|" + "P|"
        If UKflag Then Plain = Plain + "UK|" Else Plain = Plain + "|"
        Plain = Plain + VersionPrefix + "|"
        Plain = Tools.Encript.Encript(Plain)
        url = url + "?parms=" + Plain
        LastErrorPosition = "IsRegistered:GetRegistrationFromServer 3"
        Tools.file.OpenDocument(url)
    End Sub

    ''' <summary>
    ''' Returns the server's reply, or "" when either ID is empty or the call is throttled. The
    ''' Static locals keep the last-run time per instance across calls.
    ''' </summary>
    Public Function TockServer(Optional TestServerSendEmail As Integer = 0) As String
        Static TockEmailLastRun As DateTime
        Static TockEmailLastRunFlg As Boolean
        Dim Diff As Long
        Dim MaxWaiting As Long
        Dim EveryXminutes As Long
        TockServer = ""

        If Tock_email_company_id = "" Then Exit Function
        If Tock_email_product_id = "" Then Exit Function


        ' The first call always sends, because the flag is still False.
        If Not TockEmailLastRunFlg Then TockEmailLastRun = Now
        Diff = DateDiff("n", TockEmailLastRun, Now)

        'Feb2012 timers messing up with network of computers (message delivery and tock timing issues)
        '              so do tocks every 10 minutes, but nothing more than that 
        MaxWaiting = 10
        EveryXminutes = 0
        ' DateDiff "n" counts minute boundaries, so after the first call a ping goes out only once
        ' more than 10 have passed since the last one.
        If Diff > MaxWaiting Or Not TockEmailLastRunFlg Then
            Dim Url As String


            ' XMLAPI_SYNC_SERVER points the ping at another server, as it does the settings sync.
            Url = If(Environment.GetEnvironmentVariable("XMLAPI_SYNC_SERVER"), "https://www.support-server.example") & "/Software/TockServer.aspx"
            Url = Url + "?compid=" + Tock_email_company_id + "&prodid=" + Tock_email_product_id + "&compname=" + My.Computer.Name + "&every=" & EveryXminutes
            ' A nonzero TestServerSendEmail adds an empty "test" parameter to the request.
            If TestServerSendEmail Then Url = Url + "&test="
            TockServer = (GetURL(Left(Url, 2048)))

            Diff = 0
            TockEmailLastRunFlg = True
            TockEmailLastRun = Now
        End If
    End Function

End Class
