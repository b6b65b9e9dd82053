Friend Class sheetSettingsClass

    ''' <summary>
    ''' Always returns an empty string and reads nothing.
    ''' </summary>
    Public Function GetSettingByRangeNoConversion() As String
        GetSettingByRangeNoConversion = ""

    End Function
End Class
