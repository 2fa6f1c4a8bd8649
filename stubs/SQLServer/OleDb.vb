' Stand-in for SQL Server reached through System.Data.OleDb, which this machine cannot have. It
' holds only the members the SQL Server schema provider calls, and hands the work to SQLite: a
' database is a SQLite file holding SQL Server's catalog tables as plain tables (catalog.sql), and
' the server's master database, with spt_values, is attached to it under the name master.
' The connection string is a SQL Server OLE DB one. Data Source names the server, played by this
' machine whatever its name; Initial Catalog names the database, the file <catalog>.db in the
' folder SQLSERVER_STANDIN_DATA names (by default ~/.sqlserver-standin), beside master.db.
Imports Mono.Data.Sqlite

Namespace Global.System.Data

    Public Enum ConnectionState
        Closed = 0
        Open = 1
    End Enum

End Namespace

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Private _ConnectionString As String
        Friend Sqlite As SqliteConnection
        Friend OpenReaders As New List(Of OleDbDataReader)

        Public Sub New(ByVal connectionString As String)
            _ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        Public Sub Open()
            Dim settings As New Common.DbConnectionStringBuilder
            settings.ConnectionString = _ConnectionString
            Dim folder As String = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_DATA")
            If String.IsNullOrEmpty(folder) Then
                folder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".sqlserver-standin")
            End If
            Dim catalog As String = CStr(settings("Initial Catalog"))
            Dim database As String = IO.Path.Combine(folder, catalog & ".db")
            If Not IO.File.Exists(database) Then
                Throw New InvalidOperationException("Cannot open database """ & catalog & """ requested by the login.")
            End If
            Dim connection As New SqliteConnection("Data Source=" & database)
            connection.Open()
            Dim attach As SqliteCommand = connection.CreateCommand()
            attach.CommandText = "ATTACH DATABASE ? AS master"
            attach.Parameters.Add(New SqliteParameter With {.Value = IO.Path.Combine(folder, "master.db")})
            attach.ExecuteNonQuery()
            Sqlite = connection
        End Sub

        ''' <summary>
        ''' Closing the connection closes the readers still open on it.
        ''' </summary>
        Public Sub Close()
            For Each reader As OleDbDataReader In OpenReaders.ToArray()
                reader.Close()
            Next
            If Sqlite IsNot Nothing Then Sqlite.Close()
            Sqlite = Nothing
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(Me)
        End Function

    End Class

    Public Class OleDbCommand

        Private _Connection As OleDbConnection
        Public CommandText As String
        Public ReadOnly Parameters As New OleDbParameterCollection

        Friend Sub New(ByVal connection As OleDbConnection)
            _Connection = connection
        End Sub

        ''' <summary>
        ''' Runs the T-SQL as SQLite. The ? placeholders bind to the parameters in the order they
        ''' were added; their names are not used.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            Dim command As SqliteCommand = _Connection.Sqlite.CreateCommand()
            command.CommandText = SQLServerStandIn.TSql.ToSQLite(CommandText)
            For Each value As Object In Parameters.Values
                command.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return New OleDbDataReader(_Connection, command.ExecuteReader())
        End Function

    End Class

    Public Class OleDbParameterCollection

        Friend Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub

    End Class

    Public Class OleDbDataReader

        Private _Connection As OleDbConnection
        Private _Reader As SqliteDataReader

        Friend Sub New(ByVal connection As OleDbConnection, ByVal reader As SqliteDataReader)
            _Connection = connection
            _Reader = reader
            connection.OpenReaders.Add(Me)
        End Sub

        Public Function Read() As Boolean
            Return _Reader.Read()
        End Function

        Public Function GetString(ByVal ordinal As Integer) As String
            Return _Reader.GetString(ordinal)
        End Function

        Public Function GetInt16(ByVal ordinal As Integer) As Short
            Return _Reader.GetInt16(ordinal)
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            Return _Reader.GetInt32(ordinal)
        End Function

        Public Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return _Reader.GetBoolean(ordinal)
        End Function

        Public Sub Close()
            _Reader.Close()
            _Connection.OpenReaders.Remove(Me)
        End Sub

    End Class

End Namespace
