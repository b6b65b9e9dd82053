''' <summary>
''' Checks and repairs registry entries so a 64-bit process can use the 32-bit SDOEngine.&lt;n&gt;
''' COM classes, which it finds through each ProgID's CLSID key. fix64bitVersionIfNeedbe reports
''' whether one version still needs repair. make64bits scans versions 17 to 80 and calls
''' FixRegistryFor64bits for each one that is registered. runFix64bitAsAdmin starts a separate
''' executable with elevation.
''' </summary>
Public Class WelneNex64

	Const debug64 As Boolean = False

	''' <summary>
	''' Returns False only in a 64-bit process where the version's CLSID exists but its AppID has no
	''' DllSurrogate. A 32-bit process, or a version that is not registered, needs nothing, so both
	''' return True. For example, VersionNo 24 checks ProgID SDOEngine.24.
	''' </summary>
	Public Function fix64bitVersionIfNeedbe(ByVal VersionNo As Long) As Boolean
		If is64Bit() Then

			Dim found64bit As Boolean = False
			Dim testGuid As String = ""
			Dim appNname As String = ""

			appNname = "SDOEngine." & VersionNo

			testGuid = getCLSID(appNname)

			If Not testGuid = "" Then
				If Not hasBeenFixedBefore(testGuid) Then Return False Else Return True
			Else
				Return True
			End If
		Else
			Return True
		End If

	End Function

	Public Function is64Bit() As Boolean

		Return Environment.Is64BitProcess

	End Function

	Public Function hasBeenFixedBefore(ByVal Guid As String) As Boolean

		' GetValue gives Nothing when the key is absent and the "NOTSET" default when only the
		' value is absent, and both mean not fixed. An empty DllSurrogate string counts as fixed.
		Dim retval As String = CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\AppID\" & Guid, "DllSurrogate", "NOTSET"))

		If retval = "NOTSET" Or IsNothing(retval) Then
			Return False
		Else
			Return True
		End If
	End Function

	Public Function make64bits() As Boolean
		Dim NewPCNames As String = ""
		Dim PCfailed As Boolean = False

		'Sage v17

		For CounterSagePCversions As Long = 17 To 80
			Dim GuidStr As String = ""
			Dim appNname As String = ""

			appNname = "SDOEngine." & CounterSagePCversions

			GuidStr = getCLSID(appNname)

			If Not GuidStr = "" Then
				If FixRegistryFor64bits(appNname, GuidStr) Then
					NewPCNames = NewPCNames & "Added Sage V" & CounterSagePCversions & vbCrLf
				Else
					NewPCNames = NewPCNames & "FAILED Sage V" & CounterSagePCversions & vbCrLf
					PCfailed = True
				End If
			End If
		Next CounterSagePCversions

		If PCfailed Then

			MsgBox(NewPCNames & vbCrLf & vbCrLf & "This may have failed because it was not run as Administrator and therefore could not update the registery.")

		Else
			MsgBox(NewPCNames & vbCrLf & vbCrLf & "Now you can use WelneNex 64 bit version.")
		End If

	End Function

	Public Function getCLSID(ByVal AppID As String) As String

		' A missing key or a missing default value both compare equal to "" at the callers, which
		' treat that as not installed.
		Return CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & AppID & "\CLSID", "", ""))

	End Function

	Private Function FixRegistryFor64bits(ByVal AppID As String, ByVal GUID As String) As Boolean

		Dim retval As String = ""

		' Each of the three steps writes only when its entry is missing, so rerunning leaves
		' existing values alone. The steps add the CLSID's AppID pointing at the same GUID, an
		' empty DllSurrogate under that AppID, and an AppID key under HKEY_LOCAL_MACHINE.
		retval = CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" & GUID, "AppID", "NOTSET"))

		If retval = "NOTSET" Or IsNothing(retval) Then
			Dim part1 As Boolean = False

			My.Computer.Registry.ClassesRoot.CreateSubKey("Wow6432Node\CLSID\" & GUID)
			My.Computer.Registry.SetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" & GUID, "AppID", GUID)

		End If

		retval = CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\AppID\" & GUID, "DllSurrogate", "NOTSET"))

		If retval = "NOTSET" Or IsNothing(retval) Then
			Dim part1 As Boolean = False

			My.Computer.Registry.ClassesRoot.CreateSubKey("Wow6432Node\AppID\" & GUID)
			My.Computer.Registry.SetValue("HKEY_CLASSES_ROOT\Wow6432Node\AppID\" & GUID, "DllSurrogate", "")

		End If

		retval = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Classes\AppID\" & GUID, "", "NOTSET"))

		If retval = "NOTSET" Or IsNothing(retval) Then
			Dim part1 As Boolean = False

			My.Computer.Registry.LocalMachine.CreateSubKey("Software\Classes\AppID\" & GUID)
			My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Classes\AppID\" & GUID, "", "")

		End If


		' Re-reads all three entries after writing and returns True only when every one now
		' exists, so a write that did not take effect is reported as FAILED.
		Dim testGuid As String = CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" & GUID, "AppID", "NOTSET"))
		Dim dllSurrogate As String = CStr(My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\AppID\" & GUID, "DllSurrogate", "NOTSET"))
		Dim localAppID As String = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Classes\AppID\" & GUID, "", "NOTSET"))

		If testGuid = "NOTSET" Or dllSurrogate = "NOTSET" Or localAppID = "NOTSET" Or IsNothing(testGuid) Or IsNothing(dllSurrogate) Or IsNothing(localAppID) Then
			Dim part2 As Boolean = False

			Return False
		Else
			Return True
		End If

	End Function

	Public Sub runFix64bitAsAdmin(ByVal LocalWokingDirectory As String)

		Dim processr As System.Diagnostics.ProcessStartInfo
		processr = New System.Diagnostics.ProcessStartInfo

		'Run As Admin
		processr.Verb = "runas"

		'FIX 64bit
		If My.Computer.FileSystem.FileExists(LocalWokingDirectory & "\PosttTrans Make 64 bit.exe") Then
			' The "runas" verb asks Windows to start the executable elevated, and WaitForExit
			' makes this call return only after that process ends.
			processr.FileName = LocalWokingDirectory & "\PosttTrans Make 64 bit.exe"
			Dim p2 As System.Diagnostics.Process = System.Diagnostics.Process.Start(processr)
			p2.WaitForExit()

		Else

			MsgBox(LocalWokingDirectory & "\PosttTrans Make 64 bit.exe DOES NOT EXIST!!!", MsgBoxStyle.Critical, "Excel 64 bit")

		End If

	End Sub

End Class
