' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not have: each
' statement goes on to Mono.Data.Sqlite, on the file that the connection string's Data Source
' names. Only the classes and members that TData.vb and Table1TableAdapter use are here.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        ' Runs one call on SQLite and gives its errors back as OleDbException.
        Friend Shared Function Traduire(Of T)(ByVal appel As Func(Of T)) As T
            Try
                Return appel()
            Catch ex As DbException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Function

        ' Rewrites the Jet forms that SQLite refuses: "UPDATE T SET T.col" and "SELECT TOP n".
        Friend Shared Function JetVersSqlite(ByVal sql As String) As String
            sql = Regex.Replace(sql, "^(\s*UPDATE\s+(\w+)\s+SET\s+)\2\.", "$1", RegexOptions.IgnoreCase)
            Return Regex.Replace(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+(.*?);?\s*$", "SELECT $2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        ''' <summary>
        ''' A new Guid is drawn at each run, unlike the fixed schema Guids of System.Data.OleDb.
        ''' </summary>
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
        Public Shared ReadOnly Procedures As Guid = Guid.NewGuid()
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As New SqliteConnection()
        Private _chaine As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' Data Source is read as a path: |DataDirectory| is the program's folder, "\" a separator.
        Friend Shared Function Chemin(ByVal connectionString As String) As String
            Dim b As New DbConnectionStringBuilder()
            b.ConnectionString = connectionString
            Dim source As String = CStr(b("Data Source")).Trim()
            source = source.Replace("|DataDirectory|", AppDomain.CurrentDomain.BaseDirectory)
            Return source.Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        Public Property ConnectionString() As String
            Get
                Return _chaine
            End Get
            Set(ByVal value As String)
                _chaine = value
                Sqlite.ConnectionString = "Data Source=" & Chemin(value)
            End Set
        End Property

        Public Sub Open()
            OleDbException.Traduire(Function() Ouvrir())
        End Sub

        Private Function Ouvrir() As Boolean
            Sqlite.Open()
            Return True
        End Function

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(Nothing, Me)
        End Function

        ' Tables: the file's tables (TABLE_NAME at index 2); Procedures: its views (PROCEDURE_NAME
        ' at index 2, PROCEDURE_DEFINITION at index 4).
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions() As Object) As DataTable
            ' Any Guid other than Tables is answered as Procedures, and restrictions is ignored,
            ' unlike OleDb, which filters the rows by it.
            Dim genre As String = If(schema = OleDbSchemaGuid.Tables, "TABLE", "PROCEDURE")
            Dim table As New DataTable(genre)
            For Each colonne As String In {"_CATALOG", "_SCHEMA", "_NAME", "_TYPE", "_DEFINITION"}
                table.Columns.Add(genre & colonne)
            Next
            Dim cmd As New OleDbCommand("SELECT name, sql FROM sqlite_master WHERE type = @type AND name NOT LIKE 'sqlite%' ORDER BY name", Me)
            cmd.Sqlite.Parameters.AddWithValue("@type", If(genre = "TABLE", "table", "view"))
            Dim lecteur As OleDbDataReader = cmd.ExecuteReader()
            While lecteur.Read()
                Dim definition As String = Regex.Replace(lecteur(1).ToString(), "^\s*CREATE\s+VIEW\s+\S+\s+AS\s+", "", RegexOptions.IgnoreCase)
                table.Rows.Add(Nothing, Nothing, lecteur(0), genre, definition)
            End While
            lecteur.Close()
            Return table
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Friend ReadOnly Sqlite As New SqliteCommand()
        Private _connexion As OleDbConnection

        Public Sub New(ByVal commandText As String)
            Me.CommandText = commandText
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Property CommandText() As String
            Get
                Return Sqlite.CommandText
            End Get
            Set(ByVal value As String)
                ' The text is rewritten by JetVersSqlite when set, so the getter may give back
                ' other text than was set, unlike OleDb.
                Sqlite.CommandText = If(value Is Nothing, Nothing, OleDbException.JetVersSqlite(value))
            End Set
        End Property

        Public Property Connection() As OleDbConnection
            Get
                Return _connexion
            End Get
            Set(ByVal value As OleDbConnection)
                _connexion = value
                ' Setting Nothing throws here, where OleDb accepts it.
                Sqlite.Connection = value.Sqlite
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return OleDbException.Traduire(Function() Sqlite.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader(Optional ByVal behavior As CommandBehavior = CommandBehavior.Default) As OleDbDataReader
            Return New OleDbDataReader(OleDbException.Traduire(Function() Sqlite.ExecuteReader(behavior)))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly _lecteur As SqliteDataReader

        Friend Sub New(ByVal lecteur As SqliteDataReader)
            _lecteur = lecteur
        End Sub

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return _lecteur.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return _lecteur.GetValue(i)
            End Get
        End Property

        Public Function Read() As Boolean
            Return OleDbException.Traduire(Function() _lecteur.Read())
        End Function

        Public Function GetValue(ByVal i As Integer) As Object
            Return _lecteur.GetValue(i)
        End Function

        Public Sub Close()
            _lecteur.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _commande As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            _commande = selectCommand
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return OleDbException.Traduire(Function() New SqliteDataAdapter(_commande.Sqlite).Fill(dataSet, srcTable))
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return OleDbException.Traduire(Function() New SqliteDataAdapter(_commande.Sqlite).Fill(dataTable))
        End Function
    End Class

    ' Nothing in the program asks it for commands: it is only made beside the adapter.
    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class
End Namespace
