''' <summary>
''' Times a record update and warns the user once per instance when it runs past 250 ms. start must
''' set the time stamp before checkTime compares against it.
''' </summary>
Public Class Sage50TestForSlowUpdate

	Dim hasWarned As Boolean = False
	Dim timeStamp As DateTime

	Public Sub New()

	End Sub

	Public Sub start()
		timeStamp = Now

	End Sub


	Public Sub checkTime()
		If Not hasWarned Then
			Dim duration As TimeSpan = Now.Subtract(timeStamp)
			If duration.TotalMilliseconds > 250 Then
				If MsgBox("The update of Sage 50 record is taking a long time." & vbCrLf & vbCrLf & "You will be shown a web page which may help speed up the software." & vbCrLf & vbCrLf & "Stop update?", vbYesNo + vbInformation, "WelneNex (" & Format(duration.TotalMilliseconds, "#,##0") & " milli seconds )") = MsgBoxResult.Yes Then windowManager.frmStatusPRESS_STOP()
				' This runs whatever the user answered, and setting hasWarned afterwards keeps
				' later checks silent.
				Tools.Internet.OpenURLInBrowser("http://www.vendor.example/Sage50slowupdate")
				hasWarned = True
			End If

		End If
	End Sub

End Class
