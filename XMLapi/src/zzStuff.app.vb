Imports System.IO
Imports System.Net
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' The program's part of the helper object behind Tools; the shared part is
''' Sage200onlineLib/src/zzStuff.vb.
''' </summary>
Partial Friend Class zzStuff
    Public logs As New zzLogs
    Public Registry As New zzRegistry
    Public Internet As New zzInternet
    Public Mail As New zzMail
    Public Encript As New zzEncript
    Public Encrypt2 As New zzEncrypt2
    Public timer As New zzTimer
    Public Sage50receiptsMatcher As Sage50Import_TransReciptsMatcher

    ''' <summary>
    ''' Waits the given seconds while the screens stay live.
    ''' </summary>
    Public Sub WaitFor(seconds As Double)
        Dim endAt As DateTime = Now.AddSeconds(seconds)
        Do While Now < endAt
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Class zzzRegistrySettings
        Public Enum fieldType
            text
            checkBox
        End Enum
    End Class
End Class

Partial Friend Class zzFile
    ''' <summary>
    ''' The last write time; a missing file gives the file system's earliest date.
    ''' </summary>
    Public Function GetFileModifiedDateTime(fileName As String) As DateTime
        Return IO.File.GetLastWriteTime(fileName)
    End Function

    ''' <summary>
    ''' Replaces every character a file name cannot hold with "_".
    ''' </summary>
    Public Function CleanTextForFilename(s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If Array.IndexOf(Path.GetInvalidFileNameChars(), c) >= 0 Or "\/:*?""<>|".Contains(c) Then sb.Append("_"c) Else sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Runs a command line, or opens a folder or document with the program the system has for it.
    ''' A command line that is no folder, document or address runs its first word (or quoted part)
    ''' with the rest as arguments, in workingDirectory when one is given.
    ''' </summary>
    Public Sub ExecuteProcess(commandLine As String, Optional waitForExit As Boolean = False, Optional hidden As Boolean = False, Optional workingDirectory As String = "")
        Try
            Dim info As New ProcessStartInfo(commandLine)
            Dim program As RegularExpressions.Match = RegularExpressions.Regex.Match(commandLine, "^(""[^""]+""|\S+)\s+(.*)$")
            Dim isDocument As Boolean = commandLine.Contains("://") Or Directory.Exists(commandLine) Or IO.File.Exists(commandLine)
            ' Off Windows a folder, document or address goes to the desktop's opener, xdg-open,
            ' with the path's backslashes as slashes.
            If Path.DirectorySeparatorChar = "/"c AndAlso isDocument Then
                info = New ProcessStartInfo("xdg-open", """" & commandLine.Replace("\", "/") & """")
            ElseIf program.Success And Not isDocument Then
                info = New ProcessStartInfo(program.Groups(1).Value.Trim(""""c), program.Groups(2).Value)
            End If
            info.WorkingDirectory = workingDirectory
            info.UseShellExecute = True
            If hidden Then info.WindowStyle = ProcessWindowStyle.Hidden
            Dim p As Process = Process.Start(info)
            If waitForExit And Not IsNothing(p) Then p.WaitForExit()
        Catch ex As Exception
            Globals.Tools.logs.LogErrorMessage("ExecuteProcess " & commandLine & ": " & ex.Message)
        End Try
    End Sub

    Public Sub OpenDocument(document As String)
        ExecuteProcess(document)
    End Sub

    Public Sub CheckDirectoryExistsOrCreate(folder As String)
        Try
            If folder <> "" AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
        Catch ex As Exception
            Globals.Tools.logs.LogErrorMessage("Could not create folder " & folder & ": " & ex.Message)
        End Try
    End Sub

    Public Sub DeleteAllFilesInDirWith(folder As String, pattern As String)
        If Not Directory.Exists(folder) Then Exit Sub
        For Each f As String In Directory.GetFiles(folder, pattern)
            Try
                IO.File.Delete(f)
            Catch ex As Exception
                Globals.Tools.logs.LogErrorMessage("Could not delete " & f & ": " & ex.Message)
            End Try
        Next
    End Sub
End Class

Partial Friend Class zzText
    ''' <summary>
    ''' Drops control characters (below a space).
    ''' </summary>
    Public Function StripHidden(s As String, Optional unused As Object = Nothing) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If AscW(c) > 31 Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    Public Function StripHiddenAndTrim(s As Object, Optional unused As Object = Nothing) As String
        If IsDBNull(s) OrElse IsNothing(s) Then Return ""
        Return Trim(StripHidden(CStr(s)))
    End Function

    ''' <summary>
    ''' The text between the first startChr and the next endChr; "" when startChr is not there.
    ''' </summary>
    Public Function ExtractCodeInside(s As String, startChr As String, endChr As String) As String
        Return Globals.Tools.Tags.HTMLGetSection(startChr, s, endChr)
    End Function

    ''' <summary>
    ''' Splits s at every delimiter; with trimEntries each entry loses its outer spaces.
    ''' </summary>
    Public Function ExtractTextToArray(s As String, delimiter As String, Optional trimEntries As Boolean = False) As String()
        Dim parts() As String = If(s, "").Split(New String() {delimiter}, StringSplitOptions.None)
        If trimEntries Then
            For i As Integer = 0 To parts.Length - 1
                parts(i) = Trim(parts(i))
            Next
        End If
        Return parts
    End Function

    ''' <summary>
    ''' Removes one c from the front and one from the back when present: a quoted "ABC" gives ABC.
    ''' </summary>
    Public Function extractFromFrontAndBack(s As String, c As String) As String
        If IsNothing(s) Then Return ""
        If c <> "" AndAlso s.StartsWith(c) Then s = s.Substring(c.Length)
        If c <> "" AndAlso s.EndsWith(c) Then s = s.Substring(0, s.Length - c.Length)
        Return s
    End Function

    ''' <summary>
    ''' The text after the last delimiter; all of s when there is none.
    ''' </summary>
    Public Function ExtractLastWord(s As String, delimiter As String, Optional unused As Object = Nothing) As String
        If IsNothing(s) Then Return ""
        Dim p As Integer = s.LastIndexOf(delimiter, StringComparison.Ordinal)
        If p < 0 Then Return s
        Return s.Substring(p + delimiter.Length)
    End Function

    ''' <summary>
    ''' The text before the first delimiter; all of s when there is none.
    ''' </summary>
    Public Function ExtractFirstWord(s As String, delimiter As String, Optional unused As Object = Nothing) As String
        Return ExtractCode(s, False, delimiter)
    End Function

    ''' <summary>
    ''' s without its last delimiter and what follows it: "1.2.3.4" gives "1.2.3".
    ''' </summary>
    Public Function RemoveLastWord(s As String, delimiter As String) As String
        If IsNothing(s) Then Return ""
        Dim p As Integer = s.LastIndexOf(delimiter, StringComparison.Ordinal)
        If p < 0 Then Return s
        Return s.Substring(0, p)
    End Function

    Public Function NullToBlank(v As Object, defaultValue As String) As String
        If IsDBNull(v) OrElse IsNothing(v) Then Return defaultValue
        Return CStr(v)
    End Function

    ''' <summary>
    ''' The number in v, or defaultValue when v is null, empty or not a number.
    ''' </summary>
    Public Shared Function NullToZero(v As Object, defaultValue As Object) As Object
        If IsDBNull(v) OrElse IsNothing(v) OrElse Not IsNumeric(v) Then Return defaultValue
        Return CDbl(v)
    End Function

    ''' <summary>
    ''' Keeps the text before the delimiter when there is one: "ACME01,Acme Ltd" gives "ACME01".
    ''' </summary>
    Public Sub ExtractCodeIfNeedBe(ByRef s As String, delimiter As String)
        If Not IsNothing(s) AndAlso s.Contains(delimiter) Then s = ExtractCode(s, False, delimiter)
    End Sub

    ''' <summary>
    ''' Keeps letters, digits, spaces and the characters in alsoAllowed.
    ''' </summary>
    Public Function ExtractChrsSpaceAndNumbers(s As String, alsoAllowed As String, Optional unused As Object = Nothing) As String
        Dim sb As New StringBuilder
        For Each c As Char In If(s, "")
            If Char.IsLetterOrDigit(c) Or c = " "c Or If(alsoAllowed, "").Contains(c) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function
End Class

Partial Friend Class zzTags
    ''' <summary>
    ''' The text inside the first &lt;tag&gt;...&lt;/tag&gt;, or notFound. With consume set, text
    ''' loses everything up to the end of that section, so repeated calls walk the sections.
    ''' </summary>
    Public Function HTMLGetSectionFromTag(tag As String, ByRef text As String, Optional notFound As String = "", Optional consume As Boolean = False) As String
        If IsNothing(text) Then Return notFound
        Dim startTag As String = "<" & tag & ">", endTag As String = "</" & tag & ">"
        Dim p As Integer = text.IndexOf(startTag, StringComparison.Ordinal)
        If p < 0 Then Return notFound
        Dim q As Integer = text.IndexOf(endTag, p + startTag.Length, StringComparison.Ordinal)
        If q < 0 Then q = text.Length
        Dim ret As String = text.Substring(p + startTag.Length, q - p - startTag.Length)
        If consume Then text = text.Substring(Math.Min(text.Length, q + endTag.Length))
        Return ret
    End Function

    ''' <summary>
    ''' Replaces the first section from startTag to endTag with replacement; withTags replaces the
    ''' tags too, else only what is between them.
    ''' </summary>
    Public Sub ReplaceSectionBetweenTags(ByRef text As String, startTag As String, endTag As String, replacement As String, withTags As Boolean)
        If IsNothing(text) Then Exit Sub
        Dim p As Integer = text.IndexOf(startTag, StringComparison.Ordinal)
        If p < 0 Then Exit Sub
        Dim q As Integer = text.IndexOf(endTag, p + startTag.Length, StringComparison.Ordinal)
        If q < 0 Then Exit Sub
        If withTags Then
            text = text.Substring(0, p) & replacement & text.Substring(q + endTag.Length)
        Else
            text = text.Substring(0, p + startTag.Length) & replacement & text.Substring(q)
        End If
    End Sub

    ''' <summary>
    ''' The value of &lt;name&gt;...&lt;/name&gt; in xml, or defaultValue. A value (no inner tags) is
    ''' unescaped, and decoded when it was written encoded.
    ''' </summary>
    Public Function xmlGetAttribute(xml As String, name As String, defaultValue As String, encoded As Boolean) As String
        Dim v As String = HTMLGetSectionFromTag(name, xml, Nothing)
        If IsNothing(v) Then Return defaultValue
        If v.Contains("<") Then Return v
        v = Net.WebUtility.HtmlDecode(v)
        If encoded Then v = Globals.Tools.Encrypt2.DecryptSHA384(v, "ENCRYPTION_KEY")
        Return v
    End Function

    ''' <summary>
    ''' Adds the line &lt;name&gt;value&lt;/name&gt;, indented by level, escaped and encoded when asked.
    ''' </summary>
    Public Sub xmlAddAttribute(sb As StringBuilder, name As String, value As Object, level As Integer, encode As Boolean)
        Dim v As String = If(IsNothing(value), "", CStr(value))
        If encode Then v = Globals.Tools.Encrypt2.EncryptSHA384(v, "ENCRYPTION_KEY")
        sb.AppendLine(Space(level * 2) & "<" & name & ">" & System.Security.SecurityElement.Escape(v) & "</" & name & ">")
    End Sub
End Class

''' <summary>
''' Activity, Error and Warning logs (and any other name) as name1.log in the log folder; when
''' name1.log passes its size it becomes name2.log, and name2.log becomes name3.log.
''' </summary>
Friend Class zzLogs
    Public LogDirectory As String = ""
    Private ReadOnly logLock As New Object

    Public Sub LogToFile(logName As String, text As String, Optional p3 As String = "", Optional p4 As String = "", Optional p5 As String = "",
                         Optional p6 As String = "", Optional p7 As String = "", Optional p8 As String = "", Optional p9 As String = "",
                         Optional p10 As String = "", Optional p11 As String = "", Optional p12 As String = "",
                         Optional maxSize As Long = 1024000, Optional withTime As Boolean = True)
        Dim line As String = If(withTime, Format(Now, "dd/MM/yyyy HH:mm:ss") & vbTab, "") & text
        For Each part As String In New String() {p3, p4, p5, p6, p7, p8, p9, p10, p11, p12}
            If part <> "" Then line &= vbTab & part
        Next
        Dim folder As String = LogDirectory
        If folder = "" Then folder = Globals.LogDirectory
        If folder = "" Then folder = Globals.MainDir
        Dim name As String = folder & "\" & logName
        SyncLock logLock
            Try
                If IO.File.Exists(name & "1.log") AndAlso New FileInfo(name & "1.log").Length > maxSize Then
                    If IO.File.Exists(name & "3.log") Then IO.File.Delete(name & "3.log")
                    If IO.File.Exists(name & "2.log") Then IO.File.Move(name & "2.log", name & "3.log")
                    IO.File.Move(name & "1.log", name & "2.log")
                End If
                IO.File.AppendAllText(name & "1.log", line & vbCrLf)
            Catch ex As Exception
                Debug.WriteLine("Log " & name & " failed: " & ex.Message & " " & line)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes to the Error log; with no message it logs the current VB error.
    ''' </summary>
    Public Sub LogErrorMessage(Optional message As String = Nothing, Optional extraInfo As String = "")
        If IsNothing(message) Then message = "Err " & Err.Number & ": " & Err.Description
        LogToFile("Error", message, LastErrorPosition, extraInfo)
    End Sub

    ''' <summary>
    ''' Debug output; written to the Debug log only when debug mode is set in the settings.
    ''' </summary>
    Public Sub debugPrintLine(text As String, Optional p2 As Object = Nothing, Optional p3 As Object = Nothing, Optional p4 As Object = Nothing,
                              Optional p5 As Object = Nothing, Optional p6 As Object = Nothing, Optional p7 As Object = Nothing,
                              Optional p8 As Object = Nothing, Optional p9 As Object = Nothing, Optional p10 As Object = Nothing,
                              Optional p11 As Object = Nothing, Optional maxSize As Long = 1024000)
        Debug.WriteLine(text)
        If Not IsNothing(SystemSettings) AndAlso SystemSettings.GeneralSetting.DebugMode Then LogToFile("Debug", text, maxSize:=maxSize)
    End Sub
End Class

''' <summary>
''' Settings kept in the user's (and the machine's) registry.
''' </summary>
Friend Class zzRegistry
    Public Function getLocalUser(key As String, valueName As String, Optional defaultValue As String = "") As String
        Try
            Using k As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key)
                If IsNothing(k) Then Return defaultValue
                Return CStr(k.GetValue(valueName, defaultValue))
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Sub SaveLocalUser(key As String, valueName As String, value As String)
        Try
            Using k As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key)
                k.SetValue(valueName, If(value, ""))
            End Using
        Catch ex As Exception
            Globals.Tools.logs.LogErrorMessage("Registry " & key & "\" & valueName & ": " & ex.Message)
        End Try
    End Sub

    Public Sub DeleteLocalUserSubKey(key As String)
        Try
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(key, False)
        Catch ex As Exception
            Globals.Tools.logs.LogErrorMessage("Registry delete " & key & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves (saveFlg set) or restores the control's value under Software\section, by the control's
    ''' name.
    ''' </summary>
    Public Sub MakeTxtPersistant(saveFlg As Boolean, control As Control, section As String, type As zzStuff.zzzRegistrySettings.fieldType, Optional unused As Object = Nothing)
        Dim key As String = "Software\" & section.TrimEnd("\"c)
        If type = zzStuff.zzzRegistrySettings.fieldType.checkBox Then
            Dim box As CheckBox = CType(control, CheckBox)
            If saveFlg Then
                SaveLocalUser(key, control.Name, If(box.Checked, "1", "0"))
            Else
                box.Checked = getLocalUser(key, control.Name, If(box.Checked, "1", "0")) = "1"
            End If
        Else
            If saveFlg Then SaveLocalUser(key, control.Name, control.Text) Else control.Text = getLocalUser(key, control.Name, control.Text)
        End If
    End Sub

    ''' <summary>
    ''' A value from the machine's 64-bit registry view.
    ''' </summary>
    Public Function getLocalMachine64(key As String, valueName As String, defaultValue As String) As String
        Try
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                Using k As RegistryKey = baseKey.OpenSubKey(key)
                    If IsNothing(k) Then Return defaultValue
                    Return CStr(k.GetValue(valueName, defaultValue))
                End Using
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function
End Class

Friend Class zzInternet
    ''' <summary>
    ''' The licence client's company id for the ping; "" before the client is made.
    ''' </summary>
    Public ReadOnly Property Tock_email_company_id As String
        Get
            If IsNothing(GardetiaServer) Then Return ""
            Return GardetiaServer.Tock_email_company_id
        End Get
    End Property
    Public Tock_email_if_no_contact_for_x_hours As String = ""

    ''' <summary>
    ''' The page at url, or "TimeOut" when it cannot be had within the time.
    ''' </summary>
    Public Function GetURL(url As String, Optional timeOutSeconds As Integer = 30) As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Timeout = timeOutSeconds * 1000
            request.ReadWriteTimeout = timeOutSeconds * 1000
            Using response As WebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Globals.Tools.logs.LogToFile("Warning", "GetURL " & url & ": " & ex.Message)
            Return "TimeOut"
        End Try
    End Function

    Public Sub OpenURLInBrowser(url As String)
        Globals.Tools.file.OpenDocument(url)
    End Sub

    ''' <summary>
    ''' Tells the licence server this program is running (it mails when contact stops).
    ''' </summary>
    Public Sub TockServer(Optional testServerSendEmail As Integer = 0)
        If Not IsNothing(GardetiaServer) Then GardetiaServer.TockServer(testServerSendEmail)
    End Sub
End Class

Friend Class zzMail
    ''' <summary>The port of the SMTP server that SMTPServer names.</summary>
    Public SMTPPort As Integer = 25

    ''' <summary>
    ''' Sends one message through the SMTP server on this machine. False, with the error logged,
    ''' when it cannot be sent.
    ''' </summary>
    Public Function SendMailDirect(subject As String, body As String, toAddress As String, isHtml As Boolean, fromName As String, ccAddress As String) As Boolean
        Try
            Using message As New Mail.MailMessage()
                message.From = New Mail.MailAddress(FromEmail, fromName)
                For Each a As String In toAddress.Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    message.To.Add(Trim(a))
                Next
                If ccAddress <> "" Then message.CC.Add(ccAddress)
                message.Subject = subject
                message.Body = body
                message.IsBodyHtml = isHtml
                Using client As New Mail.SmtpClient(SMTPServer, SMTPPort)
                    client.Send(message)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Globals.Tools.logs.LogErrorMessage("Could not e-mail " & toAddress & ": " & ex.Message, subject)
            Return False
        End Try
    End Function

    Public Function IsValidEmail(address As String, Optional unused As Object = Nothing) As Boolean
        Try
            Return New Mail.MailAddress(address).Address = Trim(address)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

''' <summary>
''' The local reversible encoding (registry passwords and the licence client's fields).
''' </summary>
Friend Class zzEncript
    Public Function Encript(s As String) As String
        Return Globals.Tools.Encrypt2.EncryptSHA384(s, "zzEncript")
    End Function

    Public Function Dycript(s As String) As String
        Return Globals.Tools.Encrypt2.DecryptSHA384(s, "zzEncript")
    End Function
End Class

''' <summary>
''' The settings files' password encoding: the text's bytes mixed with the SHA-384 hash of the key,
''' as Base64. Decrypting with the same key gives the text back; "" stays "".
''' </summary>
Friend Class zzEncrypt2
    Public Function EncryptSHA384(text As String, key As String) As String
        If text = "" Then Return ""
        Return Convert.ToBase64String(Mix(Encoding.UTF8.GetBytes(text), key))
    End Function

    ''' <summary>
    ''' "" when the text is not something EncryptSHA384 wrote.
    ''' </summary>
    Public Function DecryptSHA384(text As String, key As String) As String
        If text = "" Then Return ""
        Try
            Return Encoding.UTF8.GetString(Mix(Convert.FromBase64String(text), key))
        Catch ex As FormatException
            Return ""
        End Try
    End Function

    Private Function Mix(data() As Byte, key As String) As Byte()
        Dim pad() As Byte
        Using sha As System.Security.Cryptography.SHA384 = System.Security.Cryptography.SHA384.Create()
            pad = sha.ComputeHash(Encoding.UTF8.GetBytes(If(key, "")))
        End Using
        Dim result(data.Length - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            result(i) = data(i) Xor pad(i Mod pad.Length)
        Next
        Return result
    End Function
End Class

''' <summary>
''' Times the work between the main form's timer ticks.
''' </summary>
Friend Class zzTimer
    Public startedAt As DateTime

    Public Sub start()
        startedAt = Now
    End Sub
End Class
