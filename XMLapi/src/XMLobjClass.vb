''' <summary>
''' Builds one mapping-driven field object for each entity type, each with its own key prefix, and
''' loads their field mappings through ReadInMappings, then processes the conversion list.
''' readInSettings must run first, because the entity fields stay Nothing until it does.
''' readInSettingsAgain reloads mappings into the same objects after clearing the shared mapping
''' state. doesMappingExist looks up codes in the shared fieldMappingInfo dictionary. The nested
''' line collections hold the line objects for the current transaction under sequential keys.
''' </summary>
Public Class XMLobjClass

    Public settingObj As settingObjClass
    Public custObj As customerObjClass
    Public suppObj As supplierObjClass
    Public projObj As projectObjClass
    Public prodObj As productObjClass
    Public transactionObj As TransactionObj
    Public transactionLinesObj As transactionLinesClass
    Public transactionNomObj As TransactionNomObj
    Public transactionNomLinesObj As transactionnomLinesClass
    Public transactionAdjObj As TransactionAdjObj
    Public transactionAdjLinesObj As transactionAdjLinesClass

    Public Sub readInSettings()
        settingObj = New settingObjClass(SystemSettings.settingClass.EntityName, "S_")
        custObj = New customerObjClass(SystemSettings.custSettingClass.EntityName, "C_")
        suppObj = New supplierObjClass(SystemSettings.suppSettingClass.EntityName, "U_")
        projObj = New projectObjClass(SystemSettings.projSettingClass.EntityName, "J_")
        prodObj = New productObjClass(SystemSettings.prodSettingClass.EntityName, "P_")
        transactionObj = New TransactionObj(SystemSettings.TransactionSetting.EntityName, "TH_")
        ' Line collections get no prefix of their own; each line object they create is given
        ' "TL_", "NL_" or "AL_" in getNexttransactionLinesObj.
        transactionLinesObj = New transactionLinesClass(SystemSettings.TransactionLineSetting.EntityName)
        transactionNomObj = New TransactionNomObj(SystemSettings.TransactionNomSetting.EntityName, "NH_")
        transactionNomLinesObj = New transactionnomLinesClass(SystemSettings.TransactionNomLineSetting.EntityName)
        transactionAdjObj = New TransactionAdjObj(SystemSettings.TransactionAdjSetting.EntityName, "AH_")
        transactionAdjLinesObj = New transactionAdjLinesClass(SystemSettings.TransactionAdjLineSetting.EntityName)

        ' Conversions are processed only after every entity's mappings are loaded, so the list
        ' they work from is complete.
        ReadInMappings()

        ' process conversions
        mappings.processConversionList()
    End Sub
    Sub ReadInMappings()
        settingObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.settingClass.TypeCode, "", "")
        custObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.custSettingClass.TypeCode, "CU", "")
        suppObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.suppSettingClass.TypeCode, "SU", "")
        projObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.projSettingClass.TypeCode, "PJ", "")
        prodObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.prodSettingClass.TypeCode, "PR", "")

        ' Each transaction header object is loaded twice: once with "TH" and no prefix, and once
        ' with "TL" and its line prefix. Line mappings are therefore loaded through the header
        ' object, never through the line collections.
        transactionObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionSetting.TypeCode, "TH", "")
        transactionObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionSetting.TypeCode, "TL", "TL_")
        transactionNomObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionNomSetting.TypeCode, "TH", "")
        transactionNomObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionNomSetting.TypeCode, "TL", "NL_")
        transactionAdjObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionAdjSetting.TypeCode, "TH", "")
        transactionAdjObj.ReadInSettingsFromAccessDB(DBConnectionString, SystemSettings.TransactionAdjSetting.TypeCode, "TL", "AL_")

    End Sub
    Public Sub readInSettingsAgain()
        ' reads in a different set of mappings from the database 
        mappings.mappingReset()
        fieldMappingInfo.Clear()
        ReadInMappings()
        mappings.processConversionList()

    End Sub
    ''' <summary>
    ''' Builds each key as prefix &amp; welneNexName, e.g. "TL_" &amp; "X" looks for "TL_X". Every
    ''' prefix except S_ is searched, and the first match returns True.
    ''' </summary>
    Public Function doesMappingExist(welneNexName As String) As Boolean
        ''checks if a particular mapping exist in any of the entities,checks by the welnenex code
        If fieldMappingInfo.ContainsKey("C_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("U_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("TH_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("TL_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("NH_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("NL_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("AH_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("AL_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("J_" & welneNexName) Then Return True
        If fieldMappingInfo.ContainsKey("P_" & welneNexName) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Gives each line object an integer key, starting at 0 and rising by one per call. Three calls
    ''' store keys 0, 1 and 2, and the next call after reset stores key 0 again.
    ''' </summary>
    Public Class transactionLinesClass
        Public transactionLines As New Dictionary(Of Integer, transactionLinesObjClass)
        ''' <summary>
        ''' Clearing the dictionary without zeroing this index would leave keys continuing from the
        ''' old count. Zeroing the index without clearing would make Dictionary.Add throw on the
        ''' repeated key 0.
        ''' </summary>
        Private transactionLines_index As Integer = 0
        Public entityName As String = ""

        Sub New(theEntityName As String)
            entityName = theEntityName
        End Sub

        Public Function getNexttransactionLinesObj() As transactionLinesObjClass
            Dim xmlLineObj As New transactionLinesObjClass(entityName, "TL_")  ' transaction line object
            transactionLines.Add(transactionLines_index, xmlLineObj)
            transactionLines_index += 1
            Return xmlLineObj
        End Function

        Public Sub reset()
            transactionLines_index = 0
            transactionLines.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Works the same way as transactionLinesClass, but for nominal lines with the "NL_" prefix.
    ''' TransactionNomObj resets it before reading each header record.
    ''' </summary>
    Public Class transactionnomLinesClass
        Public transactionLines As New Dictionary(Of Integer, transactionNomLinesObjClass)
        Private transactionLines_index As Integer = 0
        Public entityName As String = ""

        Sub New(theEntityName As String)
            entityName = theEntityName
        End Sub

        Public Function getNexttransactionLinesObj() As transactionNomLinesObjClass
            Dim xmlLineObj As New transactionNomLinesObjClass(entityName, "NL_")  ' transaction nom line object
            transactionLines.Add(transactionLines_index, xmlLineObj)
            transactionLines_index += 1
            Return xmlLineObj
        End Function

        Public Sub reset()
            transactionLines_index = 0
            transactionLines.Clear()
        End Sub
    End Class
    ''' <summary>
    ''' Works the same way for adjustment lines with the "AL_" prefix. TransactionAdjObj resets it
    ''' before reading each header, so lines never carry over between transactions.
    ''' </summary>
    Public Class transactionAdjLinesClass
        Public transactionLines As New Dictionary(Of Integer, transactionAdjLinesObjClass)
        Private transactionLines_index As Integer = 0
        Public entityName As String = ""

        Sub New(theEntityName As String)
            entityName = theEntityName
        End Sub

        Public Function getNexttransactionLinesObj() As transactionAdjLinesObjClass
            Dim xmlLineObj As New transactionAdjLinesObjClass(entityName, "AL_")  ' transaction Adj line object
            transactionLines.Add(transactionLines_index, xmlLineObj)
            transactionLines_index += 1
            Return xmlLineObj
        End Function

        ''' <summary>
        ''' Both the counter and the dictionary are cleared, so the next line is stored under key 0.
        ''' </summary>
        Public Sub reset()
            transactionLines_index = 0
            transactionLines.Clear()
        End Sub
    End Class

End Class
