''' <summary>
''' The import's progress display. The import runs unattended, so the texts are only kept (for
''' the status screen and the tests) and Stop is a flag the long loops ask for.
''' </summary>
Public Class zWindowManager
    Public StatusTitle As String = ""
    Public StatusText As String = ""
    Private stopPressed As Boolean = False

    Public Sub frmStatusShow(title As String)
        StatusTitle = title
        StatusText = ""
        stopPressed = False
    End Sub

    Public Sub frmStatusUpdate(text As String, text2 As String)
        StatusText = Trim(text & " " & text2)
    End Sub

    Public Function frmStatusIsStop() As Boolean
        Return stopPressed
    End Function

    Public Function frmStatusPRESS_STOP() As Boolean
        stopPressed = True
        Return True
    End Function

    ''' <summary>
    ''' Opens the user guide; topic names the screen asking.
    ''' </summary>
    Public Sub DoHelpInSettings(topic As String)
        Tools.file.OpenDocument("http://www.vendor-docs.example/XMLUserGuideforSage50")
    End Sub
End Class

''' <summary>
''' The template row the import reads. An XML record has no end-of-file marker row, and the values
''' the import works out (tag 36 tax code, 37 tax amount) are kept by tag number.
''' </summary>
Public Class zTemplateStructure
    Public RowGetEOFText As String = ""
    Public RowCurrentValues As New Dictionary(Of Long, Object)

    Public Sub RowCurrent_SetCellValueByTagID(TagID As Long, value As Object)
        RowCurrentValues(TagID) = value
    End Sub
End Class
