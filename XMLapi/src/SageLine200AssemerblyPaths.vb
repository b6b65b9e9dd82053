' Reads the client install folder from the current-user registry, then loads a common assembly
' from it by reflection and invokes the static GetResolver method of its resolver type.
' pointToAssembly first tries the common DLL directly in the install folder. If that fails, it
' loads the service proxy DLL from the folder, derives the common assembly's full name from the
' proxy's and loads it by name. Each step and outcome is written through LogToDocs_AddinExpress.
' FindCore200 repeats the same two-stage lookup with no logging and no result, showing exception
' messages in message boxes instead.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

Partial Public Class SageLine200AssemerblyPaths
    ''' <summary>
    ''' These values are looked up only under HKEY_CURRENT_USER, so the install location is per
    ''' user. A value written under LocalMachine is not consulted.
    ''' </summary>
    Private Const REG_PATH As String = "Software\Sage\MMS"
    Private Const REGKEY_VALUE As String = "ClientInstallLocation"
    Private Const DEFAULT_ASSEMBLY As String = "Sage.Common.dll"
    Private Const ASSEMBLY_RESOLVER As String = "Sage.Common.Utilities.AssemblyResolver"
    ''' <summary>
    ''' The method is invoked with a Nothing target, so it has to be a public static method for
    ''' Invoke to succeed.
    ''' </summary>
    Private Const RESOLVER_METHOD As String = "GetResolver"
    Private Const SAGE_MMS_SAA_CLIENT_SERVICEPROXY_DLL As String = "Sage.MMS.SAA.Client.ServiceProxy.dll"
    Private Const SAGE_MMS_SAA_CLIENT_SERVICEPROXY As String = "Sage.MMS.SAA.Client.ServiceProxy"
    Private Const SAGE_COMMON As String = "Sage.Common"

    Dim pathValue As String = String.Empty
    Dim count As Long = 0
    Dim sucess As Boolean = True

    Dim WrkDir As String = ""
    ''' <summary>
    ''' logName is joined to the My Documents log folder in LogToDocs_AddinExpress, so changing it
    ''' changes which file receives the log lines.
    ''' </summary>
    Public logName As String = "WelneNex_init.log"

    ''' <summary>
    ''' Returns True when a marker file exists or when either stage invokes GetResolver. It returns
    ''' False when the registry value is missing or both stages fail. When the ByRef flag is False,
    ''' the final-stage and catch-all dialogs are shown and the flag is set True, so reusing one
    ''' variable across calls shows those dialogs once.
    ''' </summary>
    Public Function pointToAssembly(ByRef HashowSagge200Installed As Boolean) As Boolean
        LogToDocs_AddinExpress("Excel Addin/Program Version:" + My.Application.Info.Version.ToString)
        Dim RC As Boolean = False
        ' When the marker file is present, the method returns True without reading the registry or
        ' loading anything.
        If My.Computer.FileSystem.FileExists("C:\ThisIsAdevMachine.flg") Then
            LogToDocs_AddinExpress("pointToAssembly: SKIP due to C:\ThisIsAdevMachine.flg")
            Return True
        End If

        Dim installedPath As String = String.Empty
        ' The install folder is read from the current user hive.
        Dim currentUser As RegistryKey = Registry.CurrentUser
        Dim accountingKey As RegistryKey = currentUser.OpenSubKey(REG_PATH)
        If accountingKey IsNot Nothing Then
            Dim result = accountingKey.GetValue(REGKEY_VALUE)
            If result IsNot Nothing Then
                ' TryCast yields Nothing for a non-string value such as a DWORD, which
                ' IsNullOrEmpty below treats the same as a missing value.
                installedPath = TryCast(result, String)
            End If
            accountingKey.Close()
        End If
        LogToDocs_AddinExpress("pointToAssembly: " + installedPath + " - from registery Software\Sage\MMS\ClientInstallLocation")

        Try
            If Not String.IsNullOrEmpty(installedPath) Then
                Dim successfulResolverLoad As Boolean = False
                Dim assemblyPath As String = Path.Combine(installedPath, DEFAULT_ASSEMBLY)
                ' Is this an attempt to load from DllRoot\bin
                Try
                    If File.Exists(assemblyPath) Then
                        Dim loadedAssembly As Assembly = Assembly.LoadFrom(assemblyPath)
                        Dim resolverClass As Type = loadedAssembly.[GetType](ASSEMBLY_RESOLVER)
                        Dim resolverMethod As MethodInfo = resolverClass.GetMethod(RESOLVER_METHOD)
                        resolverMethod.Invoke(Nothing, Nothing)
                        ' This flag is set only after Invoke returns normally. A partial failure
                        ' still falls through to stage two.
                        successfulResolverLoad = True
                        LogToDocs_AddinExpress("pointToAssembly2: DONE OK " + installedPath)
                        RC = True
                    End If
                Catch
                End Try

                If Not successfulResolverLoad Then
                    ' This message is logged whenever stage one did not succeed, including when
                    ' the file existed but loading or invoking failed.
                    LogToDocs_AddinExpress("pointToAssembly2: CANNOT FIND: " + assemblyPath + " try alternative method")
                    Dim ServiceProxyAssemblyPath As String = Path.Combine(installedPath, SAGE_MMS_SAA_CLIENT_SERVICEPROXY_DLL)

                    Dim client_ServiceProxyassembly As Assembly = Nothing
                    Try
                        LogToDocs_AddinExpress("pointToAssembly2: Trying " + ServiceProxyAssemblyPath)
                        ' Only FileNotFoundException is handled here. Other load errors, such as a
                        ' bad image, go to the outer Catch, which logs and shows the generic
                        ' dialog.
                        client_ServiceProxyassembly = Assembly.LoadFrom(ServiceProxyAssemblyPath)
                    Catch ex2 As FileNotFoundException
                        LogToDocs_AddinExpress("FAILED to load Sage 200 assemberlies 1 (does not work with Standard edition) ")
                        MsgBox("WelneNex error trying to load Sage 200 assembly '" + ServiceProxyAssemblyPath + "'" + vbCrLf + vbCrLf + "Error:" + ex2.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, "WelneNex")
                    End Try

                    If client_ServiceProxyassembly IsNot Nothing Then
                        Dim _Sage_CommonAssembly As String = ""
                        Dim CommonAssembly As Assembly = Nothing
                        Try
                            ' The proxy's full display name has its simple-name part replaced. For
                            ' example, "Sage.MMS.SAA.Client.ServiceProxy, Version=v,
                            ' Culture=neutral, PublicKeyToken=t" becomes "Sage.Common, Version=v,
                            ' Culture=neutral, PublicKeyToken=t". The common assembly is therefore
                            ' requested with the same version and key token as the proxy.
                            _Sage_CommonAssembly = client_ServiceProxyassembly.FullName.Replace(SAGE_MMS_SAA_CLIENT_SERVICEPROXY, SAGE_COMMON)
                            LogToDocs_AddinExpress("pointToAssembly2: going to load common name " + _Sage_CommonAssembly)
                            ' Assembly.Load by full name goes through normal binding rather than a
                            ' file path, so it can fail even when the proxy loaded from the
                            ' install folder.
                            CommonAssembly = Assembly.Load(_Sage_CommonAssembly)
                        Catch ex2 As FileNotFoundException
                            LogToDocs_AddinExpress("FAILED to load Sage 200 assemberlies 2 (does not work with Standard edition) ")
                            MsgBox("WelneNex error trying to load SAge 200 assembly '" + _Sage_CommonAssembly + "'" + vbCrLf + vbCrLf + "Error:" + ex2.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, "WelneNex")
                        End Try
                        If CommonAssembly IsNot Nothing Then
                            Dim resolverClass As Type = CommonAssembly.[GetType](ASSEMBLY_RESOLVER)
                            Dim resolverMethod As MethodInfo = resolverClass.GetMethod(RESOLVER_METHOD)
                            resolverMethod.Invoke(Nothing, Nothing)
                            RC = True
                            LogToDocs_AddinExpress("pointToAssembly2: DONE OK Stage 2 ")
                        Else
                            ' This dialog appears only while the flag is False. Later calls
                            ' sharing the same variable log the failure but stay silent.
                            If HashowSagge200Installed = False Then
                                LogToDocs_AddinExpress("FAILED to load Sage 200 assemberlies 3 (does not work with Standard edition) ")
                                MsgBox("WelneNex failed to find any Sage 200 assemberlies." + vbCrLf + vbCrLf + "Is Sage 200 installed and working?", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, "WelneNex")
                                HashowSagge200Installed = True
                            End If
                        End If
                    End If

                End If
            Else
                LogToDocs_AddinExpress("NO PATH in registery key Software\Sage\MMS\ClientInstallLocation is Sage 200 instlled?")
            End If
        Catch ex As Exception
            LogToDocs_AddinExpress("pointToAssembly:FAILED " + ex.Message)
            If HashowSagge200Installed = False Then
                MsgBox("WelneNex failed to find Sage 200 assemberly 'Sage.Common.dll'" + vbCrLf + ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, "WelneNex")
                HashowSagge200Installed = True
            End If
        End Try
        Return RC
    End Function

    ''' <summary>
    ''' Runs the same registry read and two-stage load as pointToAssembly. Because it is Shared, it
    ''' has no instance to log through, and it reports nothing back to the caller.
    ''' </summary>
    Private Shared Sub FindCore200()
        Dim installedPath As String = String.Empty
        Dim currentUser As RegistryKey = Registry.CurrentUser
        Dim accountingKey As RegistryKey = currentUser.OpenSubKey(REG_PATH)
        If accountingKey IsNot Nothing Then
            Dim result = accountingKey.GetValue(REGKEY_VALUE)
            If result IsNot Nothing Then
                installedPath = TryCast(result, String)
            End If
            accountingKey.Close()
        End If

        If Not String.IsNullOrEmpty(installedPath) Then
            Dim successfulResolverLoad As Boolean = False
            Dim assemblyPath As String = Path.Combine(installedPath, DEFAULT_ASSEMBLY)
            ' Is this an attempt to load from DllRoot\bin
            Try
                If File.Exists(assemblyPath) Then
                    Dim loadedAssembly As Assembly = Assembly.LoadFrom(assemblyPath)
                    Dim resolverClass As Type = loadedAssembly.[GetType](ASSEMBLY_RESOLVER)
                    Dim resolverMethod As MethodInfo = resolverClass.GetMethod(RESOLVER_METHOD)
                    resolverMethod.Invoke(Nothing, Nothing)
                    successfulResolverLoad = True
                End If
            Catch
            End Try

            If Not successfulResolverLoad Then
                Dim ServiceProxyAssemblyPath As String = Path.Combine(installedPath, SAGE_MMS_SAA_CLIENT_SERVICEPROXY_DLL)

                Dim client_ServiceProxyassembly As Assembly = Nothing
                Try
                    client_ServiceProxyassembly = Assembly.LoadFrom(ServiceProxyAssemblyPath)
                Catch ex2 As FileNotFoundException
                    ' Unlike pointToAssembly, this shows only the exception text and has no flag
                    ' to keep it from repeating.
                    MessageBox.Show(ex2.Message)
                End Try


                If client_ServiceProxyassembly IsNot Nothing Then
                    Dim _Sage_CommonAssembly As String = ""
                    Dim CommonAssembly As Assembly = Nothing
                    Try
                        _Sage_CommonAssembly = client_ServiceProxyassembly.FullName.Replace(SAGE_MMS_SAA_CLIENT_SERVICEPROXY, SAGE_COMMON)
                        CommonAssembly = Assembly.Load(_Sage_CommonAssembly)
                    Catch ex2 As FileNotFoundException
                        MessageBox.Show(ex2.Message)
                    End Try
                    If CommonAssembly IsNot Nothing Then
                        Dim resolverClass As Type = CommonAssembly.[GetType](ASSEMBLY_RESOLVER)
                        Dim resolverMethod As MethodInfo = resolverClass.GetMethod(RESOLVER_METHOD)
                        resolverMethod.Invoke(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub LogToDocs_AddinExpress(Mess1 As String)
        ' The file path is the user's My Documents folder, then an "Add-in Express" subfolder,
        ' then logName. The message goes through as the second argument, with the remaining
        ' arguments fixed.
        LogToActualFile(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Add-in Express\" + logName, Mess1, "", "", "", "", "", "", "", "", "", "", 1024000L)
    End Sub

End Class
