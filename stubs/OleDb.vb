' Stand-in for the Jet OLE DB provider, which exists only on Windows (Mono's System.Data.OleDb
' throws "OleDb is not implemented"). It holds only what frmDebug calls, and hands the SQL,
' unchanged, to SQLite (Mono.Data.Sqlite) on the Data Source file. CSVImporter.vbproj compiles it
' in when it is not built on Windows; a source type takes precedence over the framework's one.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' DataSource and Provider are the "Data Source" and "Provider" keys of the connection string.
    ''' </summary>
    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Property DataSource() As String
            Get
                Return CStr(Me("Data Source"))
            End Get
            Set(ByVal value As String)
                Me("Data Source") = value
            End Set
        End Property

        Public Property Provider() As String
            Get
                Return CStr(Me("Provider"))
            End Get
            Set(ByVal value As String)
                Me("Provider") = value
            End Set
        End Property
    End Class

    Public Class OleDbConnection

        Friend coSqlite As SqliteConnection

        Public Sub New(ByVal _sConnectionString As String)
            Dim loBuilder As New OleDbConnectionStringBuilder
            Dim loSqliteBuilder As New SqliteConnectionStringBuilder

            loBuilder.ConnectionString = _sConnectionString
            loSqliteBuilder.DataSource = loBuilder.DataSource
            ' As with Jet, a missing file fails to open instead of becoming an empty database.
            loSqliteBuilder.FailIfMissing = True
            coSqlite = New SqliteConnection(loSqliteBuilder.ToString)
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                Return coSqlite.State
            End Get
        End Property

        Public Sub Open()
            coSqlite.Open()
        End Sub

        Public Sub Close()
            coSqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand

        Private coCommand As SqliteCommand

        Public Sub New(ByVal _sSQL As String, ByVal _oConnection As OleDbConnection)
            coCommand = New SqliteCommand(_sSQL, _oConnection.coSqlite)
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(coCommand.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader

        Private coReader As SqliteDataReader

        Friend Sub New(ByVal _oReader As SqliteDataReader)
            coReader = _oReader
        End Sub

        Public Function Read() As Boolean
            Return coReader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal _sName As String) As Object
            Get
                Return coReader(_sName)
            End Get
        End Property

        Public Sub Close()
            coReader.Close()
        End Sub
    End Class

End Namespace
