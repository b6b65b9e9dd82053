' Persists the gateway's settings as an XML file and loads them back into a tree of plain settings
' holders. LoadSettings must run before save, because it records the file path that save writes
' to. LoadSettings reads keys through PersistantSettings by section and key name, and save writes
' the same names back as elements. That match of names is what lets a saved file load again.
' Passwords go through Encrypt2 on the way out and back, using one key string in both methods, so
' the two calls must stay paired.
Imports System.Xml
Imports System.Xml.XPath


Imports XMLapi.zzText
Imports System.IO

''' <summary>
''' Root settings object. Each public field is created at construction, so callers can read any
''' group's defaults before LoadSettings has filled it.
''' </summary>
Public Class SysSettings : Inherits xmlSettingsClass
    Public ImportFromMail As New ImportFromMailClass
    Public ImportFromSFTP As New ImportFromSFTPClass
    Public Translator As New translateSettingClass
    Public GeneralSetting As New GeneralSettingClass
    Public StockSetting As New StockSettingClass
    Public JobSetting As New JobSettingClass
    Public custSettingClass As New AccountSettingClass
    Public suppSettingClass As New supplierSettingClass
    ''' <summary>
    ''' Created here, but neither save nor LoadSettings touches it, so it keeps its constructed
    ''' values.
    ''' </summary>
    Public settingClass As New settingClassClass

    Public projSettingClass As New projSettingClass
    Public prodSettingClass As New prodSettingClass
    Public TransactionSetting As New TransactionSettingClass
    Public TransactionLineSetting As New TransactionLineSettingClass
    Public TransactionNomSetting As New TransactionNomSettingClass
    Public TransactionNomLineSetting As New TransactionNomLineSettingClass
    Public TransactionAdjSetting As New TransactionAdjSettingClass
    Public TransactionAdjLineSetting As New TransactionAdjLineSettingClass
    ''' <summary>
    ''' Not filled by LoadSettings or save; whatever sets these directories does so outside this
    ''' class.
    ''' </summary>
    Public Paths As New PathsClass

    ''' <summary>
    ''' Set only by LoadSettings. Until then save has no file name to write to.
    ''' </summary>
    Private SettingFileName As String

    ''' <summary>
    ''' Builds the whole document by string concatenation and writes it in one call, replacing the
    ''' file named in SettingFileName. Element names here must stay identical to the section and key
    ''' names LoadSettings asks for.
    ''' </summary>
    Public Sub save()
        Dim xml As String = "<?xml version=""1.0""?>" + vbCrLf

        xml = xml + "<XMLeGateway>" + vbCrLf

        Dim s As GeneralSettingClass = Me.GeneralSetting
        xml = xml + "<GeneralSettings>" + vbCrLf
        xml = xml + "   <CompanyCode>" + s.CompanyCode + "</CompanyCode>" + vbCrLf
        xml = xml + "   <UserName>" + s.UserName + "</UserName>" + vbCrLf

        ' The same key string appears in the DecryptSHA384 call in LoadSettings. Changing one
        ' without the other leaves the stored password unreadable on the next load.
        xml = xml + "   <Password>" + Globals.Tools.Encrypt2.EncryptSHA384(s.Password, "ENCRYPTION_KEY") + "</Password>" + vbCrLf
        xml = xml + "   <ExportWhen1>" + s.ExportWhen1 + "</ExportWhen1>" + vbCrLf
        xml = xml + "   <ExportWhen2>" + s.ExportWhen2 + "</ExportWhen2>" + vbCrLf
        xml = xml + "   <ExportWhen3>" + s.ExportWhen3 + "</ExportWhen3>" + vbCrLf
        xml = xml + "   <XMLFilePath>" + s.XMLFilePath + "</XMLFilePath>" + vbCrLf

        ' CStr of a Long gives digits, for example 8 becomes "8", which LoadSettings converts back
        ' to a Long.
        xml = xml + "   <close_between_hour_start>" + CStr(s.close_between_hour_start) + "</close_between_hour_start>" + vbCrLf
        xml = xml + "   <close_between_hour_end>" + CStr(s.close_between_hour_end) + "</close_between_hour_end>" + vbCrLf
        xml = xml + "   <send_errors>" + s.send_errors + "</send_errors>" + vbCrLf


        ' CStr of a Boolean gives "True" or "False", and getBooleanValue reads these back by their
        ' first letter.
        xml = xml + "   <ImportAutomatically>" + CStr(s.ImportAutomatically) + "</ImportAutomatically>" + vbCrLf
        xml = xml + "   <DeleteImportedFiles>" + CStr(s.DeleteImportedFiles) + "</DeleteImportedFiles>" + vbCrLf
        xml = xml + "   <LeaveImportedFiles>" + CStr(s.LeaveImportedFiles) + "</LeaveImportedFiles>" + vbCrLf


        xml = xml + "   <ImportedConformation>" + CStr(s.ImportedConformation) + "</ImportedConformation>" + vbCrLf


        ' The element name drops the Tock_ prefix of the field. LoadSettings reads the key
        ' "email_company_id", so the file name is the one to keep stable.
        xml = xml + "   <email_company_id>" + s.Tock_email_company_id + "</email_company_id>" + vbCrLf
        xml = xml + "   <email_product_id>" + s.Tock_email_product_id + "</email_product_id>" + vbCrLf
        xml = xml + "   <cacheXmins>" + CStr(s.cacheXmins) + "</cacheXmins>" + vbCrLf


        xml = xml + "</GeneralSettings>" + vbCrLf


        Dim q As ImportFromMailClass = Me.ImportFromMail
        ' Section name contains a hyphen and must match the section string "import_from_e-mail"
        ' used in LoadSettings.
        xml = xml + "<import_from_e-mail>" + vbCrLf
        xml = xml + "   <bymail_do_every_x_mins>" + CStr(q.bymail_do_every_x_mins) + "</bymail_do_every_x_mins>" + vbCrLf
        xml = xml + "   <bymail_incoming_server>" + q.bymail_incoming_server + "</bymail_incoming_server>" + vbCrLf
        xml = xml + "   <bymail_incoming_port>" + q.bymail_incoming_port + "</bymail_incoming_port>" + vbCrLf
        xml = xml + "   <bymail_folder>" + q.bymail_folder + "</bymail_folder>" + vbCrLf
        xml = xml + "   <bymail_username>" + q.bymail_username + "</bymail_username>" + vbCrLf
        xml = xml + "   <bymail_password>" + Globals.Tools.Encrypt2.EncryptSHA384(q.bymail_password, "ENCRYPTION_KEY") + "</bymail_password>" + vbCrLf
        xml = xml + "   <bymail_subject_prefix>" + q.bymail_subject_prefix + "</bymail_subject_prefix>" + vbCrLf
        xml = xml + "   <bymail_delete_message>" + CStr(q.bymail_delete_message) + "</bymail_delete_message>" + vbCrLf
        xml = xml + "</import_from_e-mail>" + vbCrLf

        Dim sft As ImportFromSFTPClass = Me.ImportFromSFTP
        xml = xml + "<import_from_sftp>" + vbCrLf
        xml = xml + "   <do_every_x_mins>" + CStr(sft.do_every_x_mins) + "</do_every_x_mins>" + vbCrLf
        xml = xml + "   <hostname>" + sft.HostName + "</hostname>" + vbCrLf
        xml = xml + "   <username>" + sft.UserName + "</username>" + vbCrLf
        xml = xml + "   <password>" + Globals.Tools.Encrypt2.EncryptSHA384(sft.Password, "ENCRYPTION_KEY") + "</password>" + vbCrLf
        xml = xml + "   <port>" + sft.Port + "</port>" + vbCrLf
        xml = xml + "   <folder>" + sft.folder + "</folder>" + vbCrLf
        xml = xml + "   <useSSH>" + CStr(sft.useSSH) + "</useSSH>" + vbCrLf
        xml = xml + "</import_from_sftp>" + vbCrLf

        Dim tr As translateSettingClass = Me.Translator
        xml = xml + "<Translator>" + vbCrLf
        xml = xml + "   <file_of_type>" + tr.file_of_type + "</file_of_type>" + vbCrLf
        xml = xml + "   <execute>" + tr.execute + "</execute>" + vbCrLf
        xml = xml + "</Translator>" + vbCrLf

        xml = xml + "</XMLeGateway>" + vbCrLf

        ' The two -1 arguments are passed through unchanged to WriteTextToFile.
        Globals.Tools.file.WriteTextToFile(SettingFileName, xml, -1, -1)
    End Sub


    ''' <summary>
    ''' Treats a value as true only when its first character is "T" or "Y". "True", "Yes" and "Y"
    ''' give True. "False", "No" and the empty string give False, because Left of an empty string is
    ''' empty.
    ''' </summary>
    Function getBooleanValue(ByVal t As String) As Boolean
        If Left(t, 1) = "T" Or Left(t, 1) = "Y" Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Fills the members of Me, not the SystemSettings argument, from the file at Filename. For
    ''' each key, the third argument of GetSetting is the value expected when the key is absent.
    ''' Boolean fields are only ever set to True here, so a field that is already True stays True
    ''' even if the file says "No".
    ''' </summary>
    Public Function LoadSettings(ByRef SystemSettings As SysSettings, ByVal Filename As String, ByVal ConvFilename As String, ByVal ProFilename As String)
        Dim tstr As String

        Dim PersistantSettings As New PersistantSettings(Filename, "eGatewayXML settings")

        Dim section As String
        Dim ConvPersistantSettings As New PersistantSettings(ConvFilename, "eGatewayXMLConversion settings")
        Dim ConvProPersistantSettings As New PersistantSettings(ProFilename, "eGatewayXMLConversionPro settings")

        ' Stored before any reading, so save can later write to this same path even if the file
        ' does not exist yet.
        SettingFileName = Filename

        ' The file is read only when it exists. Otherwise the GetSetting calls below are left to
        ' supply their defaults.
        If File.Exists(SettingFileName) Then
            PersistantSettings.ReadInSettingsFromFile()
        End If

        If File.Exists(ConvFilename) Then
            ConvPersistantSettings.ReadInSettingsFromFile()

        End If


        ' From here on, a failing statement is skipped and execution continues with the next one.
        ' For example, a non-numeric close_between_hour_start leaves that field at its previous
        ' value, and the rest of the settings still load.
        On Error Resume Next


        Dim s As GeneralSettingClass = Me.GeneralSetting
        section = "GeneralSettings"

        s.CompanyCode = PersistantSettings.GetSetting(section, "CompanyCode", "")
        s.UserName = PersistantSettings.GetSetting(section, "UserName", "")
        ' The stored text is passed through DecryptSHA384 with the key string save uses. An absent
        ' key hands it the empty string.
        s.Password = Globals.Tools.Encrypt2.DecryptSHA384(PersistantSettings.GetSetting(section, "Password", ""), "ENCRYPTION_KEY")
        s.ExportWhen1 = PersistantSettings.GetSetting(section, "ExportWhen1", "")
        s.ExportWhen2 = PersistantSettings.GetSetting(section, "ExportWhen2", "")
        s.ExportWhen3 = PersistantSettings.GetSetting(section, "ExportWhen3", "")
        ' Read with a default of "Definitions.mdb", but save does not write this key.
        s.DataMappaingsDB = PersistantSettings.GetSetting(section, "DataMappaingsDB", "Definitions.mdb")
        s.XMLFilePath = PersistantSettings.GetSetting(section, "XMLFilePath", "")
        s.send_errors = PersistantSettings.GetSetting(section, "send_errors", "")

        ' DebugMode is only read here. Its field stays False unless the stored value starts with T
        ' or Y.
        tstr = PersistantSettings.GetSetting(section, "DebugMode", "")
        If getBooleanValue(tstr) Then s.DebugMode = True

        tstr = PersistantSettings.GetSetting(section, "ImportedConformation", "")
        If getBooleanValue(tstr) Then s.ImportedConformation = True

        ' A default of "No" starts with N, so getBooleanValue returns False and the field is left
        ' unchanged.
        tstr = PersistantSettings.GetSetting(section, "DeleteImportedFiles", "No")
        If getBooleanValue(tstr) Then s.DeleteImportedFiles = True

        tstr = PersistantSettings.GetSetting(section, "LeaveImportedFiles", "No")
        If getBooleanValue(tstr) Then s.LeaveImportedFiles = True

        s.NotesUser = PersistantSettings.GetSetting(section, "NotesUser", "MANAGER")
        tstr = PersistantSettings.GetSetting(section, "entBrowseObject", "No")
        If getBooleanValue(tstr) Then s.entBrowseObject = True

        ' Default "Y" makes ImportAutomatically True when the key is absent.
        tstr = PersistantSettings.GetSetting(section, "ImportAutomatically", "Y")
        If getBooleanValue(tstr) Then s.ImportAutomatically = True

        ' The string result is converted implicitly to Long, so the default "8" becomes 8 and "22"
        ' becomes 22.
        s.close_between_hour_start = PersistantSettings.GetSetting(section, "close_between_hour_start", "8")
        s.close_between_hour_end = PersistantSettings.GetSetting(section, "close_between_hour_end", "22")

        s.Tock_email_company_id = PersistantSettings.GetSetting(section, "email_company_id", "")
        s.Tock_email_product_id = PersistantSettings.GetSetting(section, "email_product_id", "")

        ' Default "60" becomes the Long 60.
        s.cacheXmins = PersistantSettings.GetSetting(section, "cacheXmins", "60")


        Dim q As ImportFromMailClass = Me.ImportFromMail

        section = "import_from_e-mail"
        ' These defaults only apply when the key is missing from the file.
        q.bymail_incoming_server = PersistantSettings.GetSetting(section, "bymail_incoming_server", "imap.gmail.com")
        q.bymail_folder = PersistantSettings.GetSetting(section, "bymail_folder", "Inbox")
        q.bymail_username = PersistantSettings.GetSetting(section, "bymail_username", "xxx@gmail.com")
        q.bymail_password = Globals.Tools.Encrypt2.DecryptSHA384(PersistantSettings.GetSetting(section, "bymail_password", ""), "ENCRYPTION_KEY")
        q.bymail_subject_prefix = PersistantSettings.GetSetting(section, "bymail_subject_prefix", "")
        q.bymail_do_every_x_mins = NullToZero(PersistantSettings.GetSetting(section, "bymail_do_every_x_mins", ""), 0)
        ' Passes "993" through NullToZero before it lands in the String field
        ' bymail_incoming_port.
        q.bymail_incoming_port = NullToZero(PersistantSettings.GetSetting(section, "bymail_incoming_port", "993"), 0)
        tstr = PersistantSettings.GetSetting(section, "bymail_delete_message", "No")
        If getBooleanValue(tstr) Then q.bymail_delete_message = True


        Dim f As ImportFromSFTPClass = Me.ImportFromSFTP
        section = "import_from_sftp"
        f.HostName = PersistantSettings.GetSetting(section, "hostname", "")
        f.UserName = PersistantSettings.GetSetting(section, "username", "")
        ' Port is held as a String and defaults to "21" when the key is absent.
        f.Port = PersistantSettings.GetSetting(section, "port", "21")
        f.Password = Globals.Tools.Encrypt2.DecryptSHA384(PersistantSettings.GetSetting(section, "password", ""), "ENCRYPTION_KEY")
        f.folder = PersistantSettings.GetSetting(section, "folder", "")
        ' do_every_x_mins defaults to "0" here, before NullToZero runs.
        f.do_every_x_mins = NullToZero(PersistantSettings.GetSetting(section, "do_every_x_mins", "0"), 0)
        tstr = PersistantSettings.GetSetting(section, "useSSH", "")
        If getBooleanValue(tstr) Then f.useSSH = True

        Dim tr As translateSettingClass = Me.Translator
        section = "Translator"
        tr.file_of_type = PersistantSettings.GetSetting(section, "file_of_type", "")
        tr.execute = PersistantSettings.GetSetting(section, "execute", "")


        Dim h As TransactionSettingClass = Me.TransactionSetting
        ' This section and the TransactionLineSettings section are read but not written by save.
        ' Their defaults equal the class initialisers, so an absent key changes nothing.
        section = "TransactionHeaderSettings"

        h.EntityName = PersistantSettings.GetSetting(section, "EntityName", "TransactionHeader")


        Dim ln As TransactionLineSettingClass = Me.TransactionLineSetting
        section = "TransactionLineSettings"
        ln.EntityName = PersistantSettings.GetSetting(section, "EntityName", "TransactionLine")
    End Function


End Class


''' <summary>
''' Fixed entity name and type code. Nothing in this class's load or save changes them.
''' </summary>
Public Class settingClassClass
    Public EntityName As String = "settings"
    Public TypeCode As String = "Sage200XMLsettings"
End Class

''' <summary>
''' CompanyCode, DataMappaingsDB, XMLFilePath and send_errors have no initialiser and hold Nothing
''' until LoadSettings assigns them.
''' </summary>
Public Class GeneralSettingClass
    Public CompanyCode As String
    Public UserName As String = ""
    Public Password As String = ""
    Public ExportWhen1 As String = ""
    Public ExportWhen2 As String = ""
    Public ExportWhen3 As String = ""
    Public DataMappaingsDB As String
    Public XMLFilePath As String
    Public send_errors As String
    Public DeleteImportedFiles As Boolean
    Public LeaveImportedFiles As Boolean
    Public DebugMode As Boolean
    Public ImportedConformation As Boolean
    Public NotesUser As String
    Public entBrowseObject As Boolean
    Public ImportAutomatically As Boolean
    ''' <summary>
    ''' Stored as Long but read from the file as text and converted on assignment.
    ''' </summary>
    Public close_between_hour_start As Long
    Public close_between_hour_end As Long
    Public Tock_email_company_id As String
    Public Tock_email_product_id As String
    ''' <summary>
    ''' Loaded with a default of 60. The name suggests minutes, but nothing here uses the value.
    ''' </summary>
    Public cacheXmins As Long
End Class


''' <summary>
''' Holds the mail import options. The port is kept as a String, while the polling interval is a
''' Long.
''' </summary>
Public Class ImportFromMailClass
    Public bymail_incoming_server As String = ""
    Public bymail_incoming_port As String = ""
    Public bymail_folder As String = ""
    Public bymail_username As String = ""
    Public bymail_password As String = ""
    Public bymail_subject_prefix As String = ""
    Public bymail_do_every_x_mins As Long = 0
    Public bymail_delete_message As Boolean = False
End Class

''' <summary>
''' Holds the SFTP import options. LoadSettings sets useSSH only to True, so it needs a stored value
''' starting with T or Y to switch on.
''' </summary>
Public Class ImportFromSFTPClass
    Public HostName As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public folder As String = ""
    Public Port As String = ""
    Public do_every_x_mins As Long = 0
    Public useSSH As Boolean = False
End Class


''' <summary>
''' Both values are copied as text between the file and these fields without interpretation here.
''' </summary>
Public Class translateSettingClass
    Public file_of_type As String
    Public execute As String
End Class

''' <summary>
''' No initialiser, and neither LoadSettings nor save sets EntityName, so it stays Nothing.
''' </summary>
Public Class StockSettingClass
    Public EntityName As String
End Class

Public Class JobSettingClass
    Public EntityName As String
End Class

''' <summary>
''' Each class from here down pairs an EntityName with a TypeCode. The paired transaction header and
''' line classes share one TypeCode and differ only in EntityName.
''' </summary>
Public Class prodSettingClass
    Public EntityName As String = "Product"
    Public TypeCode As String = "Sage50prod"
End Class


Public Class projSettingClass
    Public EntityName As String = "Project"
    Public TypeCode As String = "Sage50proj"
End Class

Public Class AccountSettingClass
    Public EntityName As String = "Customer"
    Public TypeCode As String = "Sage50Cust"
End Class


Public Class supplierSettingClass
    Public EntityName As String = "Supplier"
    Public TypeCode As String = "Sage50Supp"
End Class


''' <summary>
''' LoadSettings can replace EntityName from section TransactionHeaderSettings. TypeCode is never
''' read from the file.
''' </summary>
Public Class TransactionSettingClass
    Public EntityName As String = "TransactionHeader"
    Public TypeCode As String = "Sage50Trans"
End Class

''' <summary>
''' LoadSettings can replace EntityName from section TransactionLineSettings, with the same text as
''' this default.
''' </summary>
Public Class TransactionLineSettingClass
    Public EntityName As String = "TransactionLine"
    Public TypeCode As String = "Sage50Trans"
End Class

Public Class TransactionNomSettingClass
    Public EntityName As String = "NomHeader"
    Public TypeCode As String = "Sage50TransNom"
End Class

Public Class TransactionNomLineSettingClass
    Public EntityName As String = "NomLine"
    Public TypeCode As String = "Sage50TransNom"
End Class

Public Class TransactionAdjSettingClass
    Public EntityName As String = "MoveHeader"
    Public TypeCode As String = "Sage50TransAdj"
End Class

Public Class TransactionAdjLineSettingClass
    Public EntityName As String = "MoveLine"
    Public TypeCode As String = "Sage50TransAdj"
End Class


''' <summary>
''' Directory and file locations, all uninitialised Strings. LoadSettings and save leave them
''' untouched.
''' </summary>
Public Class PathsClass
    Public Settings As String
    Public FailedXML As String
    Public ImportedXML As String
    Public MainDirectory As String
    Public LogDirectory As String
    Public InhibitDirectory As String
    Public ImportedConformation As String
    Public TempDirectory As String
    Public ProgDirectory As String
    Public StatusDirectory As String
    Public cacheDirectory As String
End Class

''' <summary>
''' Single uninitialised text field. Nothing in this file reads or writes it.
''' </summary>
Public Class ConversionCoreClass
    Public CoversionList As String
End Class
