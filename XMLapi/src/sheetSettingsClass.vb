Friend Class sheetSettingsClass

    ''' <summary>
    ''' Always returns an empty string and reads nothing, whatever the range.
    ''' </summary>
    Public Function GetSettingByRangeNoConversion(range As String) As String
        GetSettingByRangeNoConversion = ""

    End Function
End Class
