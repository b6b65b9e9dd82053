' Stand-in replacement for the commercial mail/SFTP/HTTP component: hands the work on to MailKit/SSH.NET/the framework.
Namespace Chilkat

    ''' <summary>
    ''' The component's purchase check. UnlockComponent refuses every code unless a test's own call
    ''' has first set UnlockedForTests. No key is made or accepted.
    ''' </summary>
    Public NotInheritable Class Unlock
        Public Shared UnlockedForTests As Boolean = False

        Friend Const NotUnlockedText As String = "The component is not unlocked: the purchase check refused the unlock code."

        Friend Shared Function Check(ByRef lastErrorText As String) As Boolean
            If UnlockedForTests Then
                lastErrorText = ""
                Return True
            End If
            lastErrorText = NotUnlockedText
            Return False
        End Function

        ' Runs one step for a component: success clears its LastErrorText, an exception's message goes into it.
        Friend Shared Function Run(action As Action, ByRef lastErrorText As String, ByRef lastMethodSuccess As Boolean) As Boolean
            Try
                action()
                lastErrorText = ""
                lastMethodSuccess = True
            Catch ex As Exception
                lastErrorText = ex.Message
                lastMethodSuccess = False
            End Try
            Return lastMethodSuccess
        End Function
    End Class

End Namespace
