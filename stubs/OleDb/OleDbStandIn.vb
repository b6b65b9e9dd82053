' Stand-in for the Jet OLE DB provider over SQLite (Mono.Data.Sqlite), compiled into XMLapi only off Windows.
'
' Mono throws NotImplementedException for every System.Data.OleDb call. XMLapi.vbproj compiles this file
' when the build is not on Windows; Visual Basic binds these source types before the framework's, so the
' program's own reading code (exportDataClass, exportfieldMappingInfoClass, frmSelectCols, XMLtagToFile,
' FieldClass) runs unchanged, and the Windows build keeps the real provider.
'
' Only what the program calls is here: New OleDbConnection(connectionString), Open, Close;
' New OleDbCommand(sql, connection), Parameters.AddWithValue, ExecuteReader; and a reader with Read,
' Item(name) / (name) and Close.
'
' The SQL text is handed to SQLite unchanged. `?` marks bind by position, as in OLE DB, so the names
' given to AddWithValue play no part. The definitions' SQL file declares Yes/No columns YESNO and long
' integers INT, which Mono.Data.Sqlite hands back as Boolean and Integer, and NULL comes back as DBNull,
' as from the Jet provider. The database password in the connection string guards no licence and is
' ignored; so is the Provider.
'
' Which database: the connection string's Data Source names the .mdb file. A private in-memory
' database is built for the connection from SQL text (schema and rows), the first of:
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
        ''' Builds an in-memory database from the SQL file found for the Data Source. Throws when the connection is already open, when no Data Source is given, or when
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
            Dim parameter As New OleDbParameter(value)
            _items.Add(parameter)
            Return parameter
        End Function

        Friend ReadOnly Property Items As List(Of OleDbParameter)
            Get
                Return _items
            End Get
        End Property
    End Class

    Public NotInheritable Class OleDbParameter
        Private ReadOnly _value As Object

        Friend Sub New(value As Object)
            _value = value
        End Sub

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

        Friend Sub New(reader As SqliteDataReader, command As SqliteCommand)
            _reader = reader
            _command = command
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        ''' <summary>
        ''' The named column's value; an unknown name throws IndexOutOfRangeException, as the Jet
        ''' provider does.
        ''' </summary>
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                For i As Integer = 0 To _reader.FieldCount - 1
                    If String.Equals(_reader.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return _reader.GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Sub Close()
            _reader.Close()
            _command.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>
    ''' Builds the in-memory database a Data Source names (see the head of this file).
    ''' </summary>
    Friend NotInheritable Class DefinitionsSource
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The Data Source value of a connection string, without its quotes; "" when there is none.
        ''' </summary>
        Public Shared Function DataSourceOf(connectionString As String) As String
            Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(connectionString, "Data Source\s*=\s*(?:'([^']*)'|""([^""]*)""|([^;]*))", RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Return ""
            Return (m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value).Trim()
        End Function

        ''' <summary>
        ''' A new in-memory database loaded from the SQL file found for the named file: the file beside
        ''' it with the ending .sql, that name in the program's folder, or Definitions.sql there. Off
        ''' Windows a backslash in the name is a folder separator.
        ''' </summary>
        Public Shared Function OpenDatabase(dataSource As String) As SqliteConnection
            Dim named As String = dataSource.Replace("\"c, Path.DirectorySeparatorChar)
            Dim programFolder As String = AppDomain.CurrentDomain.BaseDirectory
            Dim candidates As String() = {Path.ChangeExtension(named, ".sql"), Path.Combine(programFolder, Path.GetFileNameWithoutExtension(named) & ".sql"), Path.Combine(programFolder, "Definitions.sql")}
            Dim sqlFile As String = Array.Find(candidates, Function(c) IO.File.Exists(c))
            If sqlFile Is Nothing Then
                Throw New FileNotFoundException("Could not find file '" & dataSource & "', nor SQL text for it (" & String.Join(", ", candidates) & ").", dataSource)
            End If

            Dim memory As New SqliteConnection("Data Source=:memory:")
            memory.Open()
            Try
                Using load As SqliteCommand = memory.CreateCommand()
                    load.CommandText = IO.File.ReadAllText(sqlFile, Encoding.UTF8)
                    load.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                memory.Dispose()
                Throw New InvalidDataException("Could not load the definitions from " & sqlFile & ": " & ex.Message, ex)
            End Try
            Return memory
        End Function
    End Class

End Namespace
