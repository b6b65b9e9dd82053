' Stand-in for the Jet OLE DB provider over SQLite (Mono.Data.Sqlite), compiled into XMLapi only off Windows.
'
' Mono throws NotImplementedException for every System.Data.OleDb call. XMLapi.vbproj compiles this file
' when the build is not on Windows; Visual Basic binds these source types before the framework's, so the
' program's own reading code (exportDataClass, exportfieldMappingInfoClass, frmSelectCols, XMLtagToFile,
' FieldClass) runs unchanged, and the Windows build keeps the real provider.
'
' Only what the program calls is here: New OleDbConnection(connectionString), Open, Close;
' New OleDbCommand(sql, connection), Parameters.AddWithValue, ExecuteReader; and a reader with Read,
' Item(name) / (name), Item(i), GetValue, GetString, GetOrdinal, IsDBNull, FieldCount, Close.
'
' The SQL text is handed to SQLite unchanged. `?` marks bind by position, as in OLE DB, so the names
' given to AddWithValue play no part. The definitions' SQL file declares Yes/No columns YESNO and long
' integers INT, which Mono.Data.Sqlite hands back as Boolean and Integer, and NULL comes back as DBNull,
' as from the Jet provider. The database password in the connection string guards no licence and is
' ignored; so is the Provider.
'
' Which database: the connection string's Data Source names the .mdb file. If that file is an SQLite
' database it is opened as it is. Otherwise a private in-memory database is built for the connection
' from SQL text (schema and rows), the first of:
'   1. the file beside it with the same base name and the ending .sql (Definitions.mdb -> Definitions.sql);
'   2. a file of that name (base name + .sql) in the program's folder;
'   3. Definitions.sql in the program's folder.
' Backslashes in the path count as folder separators off Windows. An in-memory database lives as long as
' its connection, so nothing is ever written back to the SQL file.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' A connection to the definitions database named by "Data Source=" in a Jet connection string.
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _connectionString As String
        Private _database As SqliteConnection

        Public Sub New(connectionString As String)
            _connectionString = If(connectionString, "")
        End Sub

        ''' <summary>
        ''' Opens the SQLite file named by Data Source, or builds an in-memory database from the SQL file
        ''' found for it. Throws when the connection is already open, when no Data Source is given, or when
        ''' neither a database nor an SQL file can be found.
        ''' </summary>
        Public Sub Open()
            If _database IsNot Nothing Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            Dim dataSource As String = DefinitionsSource.DataSourceOf(_connectionString)
            If dataSource = "" Then
                Throw New ArgumentException("The connection string names no Data Source: " & _connectionString)
            End If
            _database = DefinitionsSource.OpenDatabase(dataSource)
        End Sub

        ''' <summary>
        ''' Closes the connection; an in-memory database goes with it. Closing a closed connection does nothing.
        ''' </summary>
        Public Sub Close()
            If _database IsNot Nothing Then
                _database.Dispose()
                _database = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                Return _database
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A SELECT on an open <see cref="OleDbConnection"/>, with positional parameters.
    ''' </summary>
    Public NotInheritable Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _commandText As String
        Private ReadOnly _connection As OleDbConnection
        Private ReadOnly _parameters As New OleDbParameterCollection

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _commandText = If(cmdText, "")
            _connection = connection
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>
        ''' Runs the command text unchanged, binding the parameters to the `?` marks in the order they
        ''' were added.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            If _connection Is Nothing OrElse _connection.Sqlite Is Nothing Then
                Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            End If
            Dim command As SqliteCommand = _connection.Sqlite.CreateCommand()
            command.CommandText = _commandText
            For Each parameter As OleDbParameter In _parameters.Items
                Dim bound As New SqliteParameter()
                bound.Value = If(parameter.Value, CObj(DBNull.Value))
                command.Parameters.Add(bound)
            Next
            Return New OleDbDataReader(command.ExecuteReader(), command)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' The parameters of one command, bound by position.
    ''' </summary>
    Public NotInheritable Class OleDbParameterCollection
        Private ReadOnly _items As New List(Of OleDbParameter)

        ''' <summary>
        ''' Adds a parameter. As with OLE DB, the name is only a label: the position decides which `?`
        ''' it fills.
        ''' </summary>
        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim parameter As New OleDbParameter(parameterName, value)
            _items.Add(parameter)
            Return parameter
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Friend ReadOnly Property Items As List(Of OleDbParameter)
            Get
                Return _items
            End Get
        End Property
    End Class

    Public NotInheritable Class OleDbParameter
        Private ReadOnly _parameterName As String
        Private ReadOnly _value As Object

        Friend Sub New(parameterName As String, value As Object)
            _parameterName = parameterName
            _value = value
        End Sub

        Public ReadOnly Property ParameterName As String
            Get
                Return _parameterName
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Forward-only rows of one SELECT. Columns are found by name without regard to case, as with Jet;
    ''' NULL reads as DBNull.Value.
    ''' </summary>
    Public NotInheritable Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly _reader As SqliteDataReader
        Private ReadOnly _command As SqliteCommand
        Private _ordinals As Dictionary(Of String, Integer)

        Friend Sub New(reader As SqliteDataReader, command As SqliteCommand)
            _reader = reader
            _command = command
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _reader.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _reader.GetValue(GetOrdinal(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _reader.GetValue(ordinal)
            End Get
        End Property

        Public Function GetValue(ordinal As Integer) As Object
            Return _reader.GetValue(ordinal)
        End Function

        ''' <summary>
        ''' The column's text; like the Jet provider, a NULL or non-text column throws InvalidCastException.
        ''' </summary>
        Public Function GetString(ordinal As Integer) As String
            Dim value As Object = _reader.GetValue(ordinal)
            If TypeOf value Is String Then Return DirectCast(value, String)
            Throw New InvalidCastException("Specified cast is not valid: column " & _reader.GetName(ordinal) & " holds " & If(TypeOf value Is DBNull, "NULL", value.GetType().Name) & ".")
        End Function

        Public Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf _reader.GetValue(ordinal) Is DBNull
        End Function

        ''' <summary>
        ''' The position of the named column, ignoring case. An unknown name throws
        ''' IndexOutOfRangeException with the name as its message, as the Jet provider does.
        ''' </summary>
        Public Function GetOrdinal(name As String) As Integer
            If _ordinals Is Nothing Then
                _ordinals = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To _reader.FieldCount - 1
                    Dim columnName As String = _reader.GetName(i)
                    If Not _ordinals.ContainsKey(columnName) Then _ordinals.Add(columnName, i)
                Next
            End If
            Dim ordinal As Integer
            If name IsNot Nothing AndAlso _ordinals.TryGetValue(name, ordinal) Then Return ordinal
            Throw New IndexOutOfRangeException(name)
        End Function

        Public Sub Close()
            _reader.Close()
            _command.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>
    ''' Finds and opens the database a Data Source names (see the head of this file).
    ''' </summary>
    Friend NotInheritable Class DefinitionsSource
        Private Const FallbackSqlFile As String = "Definitions.sql"
        Private Shared ReadOnly ScriptCache As New Dictionary(Of String, KeyValuePair(Of DateTime, String))(StringComparer.Ordinal)
        Private Shared ReadOnly CacheLock As New Object

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The Data Source value of a connection string, with surrounding quotes removed; "" when there
        ''' is none. Keys match without regard to case; a value may be quoted with ' or " and then hold ';'.
        ''' </summary>
        Public Shared Function DataSourceOf(connectionString As String) As String
            Dim position As Integer = 0
            Dim text As String = connectionString
            While position < text.Length
                Dim equals As Integer = text.IndexOf("="c, position)
                If equals < 0 Then Exit While
                Dim key As String = text.Substring(position, equals - position).Trim()
                Dim valueStart As Integer = equals + 1
                While valueStart < text.Length AndAlso text(valueStart) = " "c
                    valueStart += 1
                End While
                Dim value As String
                Dim nextPosition As Integer
                If valueStart < text.Length AndAlso (text(valueStart) = "'"c OrElse text(valueStart) = """"c) Then
                    Dim quote As Char = text(valueStart)
                    Dim closing As Integer = text.IndexOf(quote, valueStart + 1)
                    If closing < 0 Then closing = text.Length
                    value = text.Substring(valueStart + 1, closing - valueStart - 1)
                    Dim semicolon As Integer = text.IndexOf(";"c, Math.Min(closing, text.Length))
                    nextPosition = If(semicolon < 0, text.Length, semicolon + 1)
                Else
                    Dim semicolon As Integer = text.IndexOf(";"c, valueStart)
                    If semicolon < 0 Then semicolon = text.Length
                    value = text.Substring(valueStart, semicolon - valueStart).Trim()
                    nextPosition = semicolon + 1
                End If
                If String.Equals(key, "Data Source", StringComparison.OrdinalIgnoreCase) Then Return value
                position = nextPosition
            End While
            Return ""
        End Function

        ''' <summary>
        ''' An open SQLite connection for the named file: the file itself when it is an SQLite database,
        ''' else a new in-memory database loaded from the SQL file found for it.
        ''' </summary>
        Public Shared Function OpenDatabase(dataSource As String) As SqliteConnection
            Dim named As String = LocalPath(dataSource)
            If IsSqliteDatabase(named) Then
                Dim builder As New SqliteConnectionStringBuilder()
                builder.DataSource = named
                Dim fileConnection As New SqliteConnection(builder.ConnectionString)
                fileConnection.Open()
                Return fileConnection
            End If

            Dim candidates As List(Of String) = SqlFileCandidates(named)
            Dim sqlFile As String = ""
            For Each candidate As String In candidates
                If IO.File.Exists(candidate) Then
                    sqlFile = Path.GetFullPath(candidate)
                    Exit For
                End If
            Next
            If sqlFile = "" Then
                Throw New FileNotFoundException("Could not find file '" & dataSource & "', nor SQL text for it (" &
                    String.Join(", ", candidates) & ").", dataSource)
            End If

            Dim memory As New SqliteConnection("Data Source=:memory:")
            memory.Open()
            Try
                Using transaction As SqliteTransaction = memory.BeginTransaction()
                    Using load As SqliteCommand = memory.CreateCommand()
                        load.Transaction = transaction
                        load.CommandText = ScriptOf(sqlFile)
                        load.ExecuteNonQuery()
                    End Using
                    transaction.Commit()
                End Using
            Catch ex As Exception
                memory.Dispose()
                Throw New InvalidDataException("Could not load the definitions from " & sqlFile & ": " & ex.Message, ex)
            End Try
            Return memory
        End Function

        ''' <summary>
        ''' The path as this system reads it: off Windows a backslash is a folder separator, so
        ''' "/opt/app\Definitions.mdb" becomes "/opt/app/Definitions.mdb".
        ''' </summary>
        Private Shared Function LocalPath(dataSource As String) As String
            Dim p As String = dataSource.Trim()
            If Path.DirectorySeparatorChar <> "\"c Then p = p.Replace("\"c, Path.DirectorySeparatorChar)
            Return p
        End Function

        Private Shared Function IsSqliteDatabase(file As String) As Boolean
            If Not IO.File.Exists(file) Then Return False
            Dim header As Byte() = Encoding.ASCII.GetBytes("SQLite format 3" & ChrW(0))
            Try
                Using stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Dim buffer(header.Length - 1) As Byte
                    If stream.Read(buffer, 0, buffer.Length) <> buffer.Length Then Return False
                    For i As Integer = 0 To header.Length - 1
                        If buffer(i) <> header(i) Then Return False
                    Next
                    Return True
                End Using
            Catch ex As IOException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Where the SQL text for the named database may be, in the order tried.
        ''' </summary>
        Private Shared Function SqlFileCandidates(named As String) As List(Of String)
            Dim candidates As New List(Of String)
            Dim baseName As String = Path.GetFileNameWithoutExtension(named)
            If baseName <> "" Then
                candidates.Add(Path.ChangeExtension(named, ".sql"))
                candidates.Add(Path.Combine(ProgramFolder(), baseName & ".sql"))
            End If
            Dim fallback As String = Path.Combine(ProgramFolder(), FallbackSqlFile)
            If Not candidates.Contains(fallback) Then candidates.Add(fallback)
            Return candidates
        End Function

        Private Shared Function ProgramFolder() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function

        ''' <summary>
        ''' The SQL file's text, read again only when the file has changed.
        ''' </summary>
        Private Shared Function ScriptOf(sqlFile As String) As String
            Dim written As DateTime = IO.File.GetLastWriteTimeUtc(sqlFile)
            SyncLock CacheLock
                Dim cached As KeyValuePair(Of DateTime, String) = Nothing
                If ScriptCache.TryGetValue(sqlFile, cached) AndAlso cached.Key = written Then Return cached.Value
                Dim script As String = IO.File.ReadAllText(sqlFile, Encoding.UTF8)
                ScriptCache(sqlFile) = New KeyValuePair(Of DateTime, String)(written, script)
                Return script
            End SyncLock
        End Function
    End Class

End Namespace
