''' <summary>
''' Reads a settings file as SysSettings.save writes it: one root element holding sections, each
''' holding &lt;key&gt;value&lt;/key&gt; lines. Values are read as written, without XML unescaping, as
''' save writes them unescaped.
''' </summary>
Public Class PersistantSettings
    Private ReadOnly fileName As String
    Private fileText As String = ""

    ''' <summary>
    ''' The title names the file's purpose; it is not stored in the file.
    ''' </summary>
    Public Sub New(fileName As String, title As String)
        Me.fileName = fileName
    End Sub

    ''' <summary>
    ''' Until this runs, or when the file cannot be read, every GetSetting gives its default.
    ''' </summary>
    Public Sub ReadInSettingsFromFile()
        Dim t As String = ""
        If Tools.file.ReadFileToText(fileName, t) Then fileText = t
    End Sub

    Public Function GetSetting(section As String, key As String, defaultValue As String) As String
        Dim sectionText As String = Tools.Tags.HTMLGetSectionFromTag(section, fileText, Nothing)
        If IsNothing(sectionText) Then Return defaultValue
        Dim value As String = Tools.Tags.HTMLGetSectionFromTag(key, sectionText, Nothing)
        If IsNothing(value) Then Return defaultValue
        Return value
    End Function
End Class
