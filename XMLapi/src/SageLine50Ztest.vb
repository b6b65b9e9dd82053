''' <summary>
''' Small numeric helpers for the ledger screen and the export.
''' </summary>
Public Class SageLine50Ztest
    Private ows As Object

    Public Sub New(ByRef w As Object)
        ows = w
    End Sub

    ''' <summary>
    ''' Holds no cache; here because SageLine50.ResetAllCache calls every helper.
    ''' </summary>
    Public Sub ResetAllCache()
    End Sub

    ''' <summary>
    ''' Rounds halves away from zero, as money is rounded: 2.125 gives 2.13, -2.125 gives -2.13.
    ''' </summary>
    Public Function roundDp(ByVal value As Double, ByVal dp As Integer) As Double
        Return Math.Round(value, dp, MidpointRounding.AwayFromZero)
    End Function
End Class
