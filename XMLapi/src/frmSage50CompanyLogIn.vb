' Lets the user pick a username for a company path and reports the choice through public fields.
' populateUserList fills the list from acc.getUserAndLoggedInList; the caller then shows the form
' and reads retOK and txtUserTxt once it hides. Option Compare Text makes InStr matching
' case-insensitive.
Option Compare Text

Imports Microsoft.VisualBasic
Imports System
Imports System.IO

Public Class frmSage50CompanyLogIn

    Public retOK As String = ""

    Public txtUserTxt As String = ""

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'continue
        txtUserTxt = txtUser.Text
        ' Names containing " -- " need confirmation before being used.
        If InStr(txtUserTxt, " -- ") > 0 Then
            ' remove suffix of [comp.file] if been added
            If MsgBox("Are you sure you want to use this username as it is in use?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.No Then
                Exit Sub
            End If
            txtUserTxt = Tools.Text.ExtractCode(txtUserTxt, True, " --")
        End If
        retOK = "OK"
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        retOK = "CANCEL"
        Me.Hide()
    End Sub

    Public Sub populateUserList(CompanyPath As String)
        Dim userList As String = ""
        userList = acc.getUserAndLoggedInList(CompanyPath, False)
        txtUser.Items.Clear()
        Dim user As String = Tools.Text.ExtractCode(userList, True, "|")
        ' Entries are pipe-separated, and the loop ends when ExtractCode returns an empty string.
        While user <> ""
            Dim id As String = StripHidden(user, 0)
            ' Entries with at most one character left after stripping are skipped.
            If Len(id) > 1 Then
                txtUser.Items.Add(user)
            End If
            user = Tools.Text.ExtractCode(userList, True, "|")
        End While
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs)
        retOK = "CHANGE"
        Me.Hide()
    End Sub

    Public Function StripHidden(Text As String, Optional ByVal AndSpace As Integer = 0) As String
        ' this will remove any hidden characters in the string.
        ' that might have ended up at the start or end of the string
        Dim limit As Long = 32
        If AndSpace <> 0 Then limit = 33

        Dim x As Long
        Dim SB As New System.Text.StringBuilder
        For x = 1 To Len(Text)
            ' Characters are dropped anywhere in the string, not only at its ends. For example,
            ' "a?b " with AndSpace 1 becomes "ab".
            If Asc(Mid(Text, CInt(x), 1)) >= limit And Asc(Mid(Text, CInt(x), 1)) <> 63 Then SB.Append(Mid(Text, CInt(x), 1))
        Next
        Return SB.ToString
    End Function

End Class
