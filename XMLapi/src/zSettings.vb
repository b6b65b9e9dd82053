''' <summary>
''' zSettings holds program-wide settings as public fields, plus a nested holder for login settings
''' and a helper that reads search text typed so far. In zglobalSettings, every getter and setter
''' calls load first while readIn is False. So load's fixed values are in place before any read, and
''' a value set afterwards is not overwritten by a later accessor call. ShouldDoAFullNameSearch
''' returns its results only through ByRef arguments and may shorten the caller's text.
''' </summary>
Public Class zSettings
    Public settingsRegNameOnServer = "PostTranXML"
    Public settingsInRegistery = "PostTranXML"
    Public Class zglobalSettings

        Private Simply_DataKey As String = ""
        Private MSSQLuserName As String = ""
        Private MSSQLpassword As String = ""
        Private MSSQLuse As Boolean = False
        ''' <summary>
        ''' Set only by load; every accessor tests it, so load runs on the first get or set and not
        ''' again through accessors.
        ''' </summary>
        Private readIn As Boolean = False
        Sub New()

        End Sub
        ''' <summary>
        ''' Sets the login fields to fixed values with SQL Server login turned on, once, before the
        ''' first get or set, and always returns True.
        ''' </summary>
        Public Function load()
            load = True
            MSSQLuserName = "sa"
            MSSQLpassword = "<MSSQL_PASSWORD>"
            MSSQLuse = True
            readIn = True

            Exit Function

        End Function

        ''' <summary>
        ''' Stores nothing and always returns True; its return type is untyped, so callers receive
        ''' an Object.
        ''' </summary>
        Public Function save()
            save = True
        End Function


        Public Function getSimply_DataKey() As String
            If Not readIn Then
                load()
            End If
            Return Simply_DataKey
        End Function
        Public Sub setSimply_DataKey(ByVal t As String)
            If Not readIn Then
                load()
            End If
            Simply_DataKey = t
        End Sub

        Public Function getMSSQLuserName() As String
            If Not readIn Then
                load()
            End If
            Return MSSQLuserName
        End Function
        ''' <summary>
        ''' Loading before the assignment matters: otherwise the next getter would run load and
        ''' replace this value with the fixed one.
        ''' </summary>
        Public Sub setMSSQLuserName(ByVal t As String)
            If Not readIn Then
                load()
            End If
            MSSQLuserName = t
        End Sub

        Public Function getMSSQLpassword() As String
            If Not readIn Then
                load()
            End If
            Return MSSQLpassword
        End Function
        Public Sub setMSSQLpassword(ByVal t As String)
            If Not readIn Then
                load()
            End If
            MSSQLpassword = t
        End Sub

        Public Function getMSSQLuse() As Boolean
            If Not readIn Then
                load()
            End If
            Return MSSQLuse
        End Function
        Public Sub setMSSQLuse(ByVal t As Boolean)
            If Not readIn Then
                load()
            End If
            MSSQLuse = t
        End Sub


    End Class
    Public globalSettings As New zglobalSettings

    Public htmlStyle = "<style>table {font-size:15px;font-family:arial;} body {font-size:15px;font-family:arial;} small {font-size:12px;font-family:arial;} strong {font-family:arial;color:red;font-weight: bold;} </style>"
    Public AccountsAppVersion As Long = 32
    Public AccountsAppVersioForceVersionNo As Long = 0
    Public AccountsAppID As String = ""
    Public AccountsName As String = "Sage 200"
    Public XMLrecordName As String = ""
    Public settingsRegNameAll = "XML"
    Public settingsRegName = "POSTTRANXMLAPI"
    ''' <summary>
    ''' The flags are only ever set to True, never cleared. For example, "$ab" becomes "ab" with
    ''' DoNameSearch True, and " " sets IncludeAll, then loses its space to become "" with
    ''' DoNameSearch True. Only one leading space is removed, so "  ab" becomes " ab".
    ''' </summary>
    Public Sub ShouldDoAFullNameSearch(ByRef TyedSoFar As String, ByRef IncludeAll As Boolean, ByRef DoNameSearch As Boolean)
        If TyedSoFar = "$" Or TyedSoFar = " " Then
            IncludeAll = True
        End If
        If InStr(TyedSoFar, "$", CompareMethod.Text) > 0 Then
            TyedSoFar = TyedSoFar.Replace("$", "")
            DoNameSearch = True
        End If
        If Left(TyedSoFar, 1) = " " Then
            TyedSoFar = Right(TyedSoFar, Len(TyedSoFar) - 1)
            DoNameSearch = True
        End If

    End Sub


    Public LocalWokingDirectory As String = "d:\Dump"
    Public NetWorkDirectory As String = "d:\Dump"
    Public couldNotOpenToolkitbeacuseOf64Bits = False
End Class
