' Models stored procedures and the collection that lists them from the SQL Server catalog.
' SQLServerStoredProcedures queries sysobjects once, creates a SQLServerStoredProcedure for each
' row with the shared connection, and then closes it. Each procedure later reopens that connection
' to read its own source text in DDL, and builds its permission collection only when first asked.
Imports DataSchemaBase
Imports System.Diagnostics
Imports System.Text

Public Class SQLServerStoredProcedure
    Inherits IStoredProcedureBase

    Private _dbConn As System.Data.OleDb.OleDbConnection

    Private _Name As String
    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public Overrides ReadOnly Property DDL() As String
        Get
            ' syscomments may hold the text in several rows. Ordering by colid rebuilds it in
            ' sequence, with NewLine after each row. An encrypted procedure's text is NULL, read
            ' as an empty row.
            Dim sSQL As String = "SELECT isnull(syscomments.TEXT, '') FROM syscomments, SYSOBJECTS Where SYSOBJECTS.ID = SYSCOMMENTS.ID " & _
                                                       " AND SYSOBJECTS.NAME = ? ORDER BY SYSCOMMENTS.COLID"
            ' The shared connection is opened only if needed, but the Finally always closes it, so
            ' it is closed after each DDL read even if it was open on entry.
            If _dbConn.State <> ConnectionState.Open Then
                _dbConn.Open()
            End If
            Dim sb As New StringBuilder
            Dim oCommand As System.Data.OleDb.OleDbCommand = _dbConn.CreateCommand
            oCommand.CommandText = sSQL
            ' OleDb binds parameters to the ? by position, so the name given here has no effect.
            oCommand.Parameters.AddWithValue("@name", _Name)
            Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
            Try
                While oDataReader.Read
                    sb.Append(oDataReader.GetString(0))
                    sb.Append(SQLServerDataSchemaMain.NewLine)
                End While
                ' For source chunks A and B the result is A, NewLine, B, NewLine,
                ' CommandTerminator, NewLine; with no matching row it is only the terminator and
                ' NewLine.
                sb.Append(SQLServerDataSchemaMain.CommandTerminator)
                sb.Append(SQLServerDataSchemaMain.NewLine)
            Finally
                oDataReader.Close()
                _dbConn.Close()
            End Try
            Return sb.ToString
        End Get
    End Property

    Private _Permissions As SQLServerPermissions
    Public Overrides ReadOnly Property Permissions() As IPermissionCollection
        Get
            If _Permissions Is Nothing Then
                ' Created on first access and cached, with this procedure as owner and the same
                ' connection.
                _Permissions = New SQLServerPermissions(Me, _dbConn)
            End If
            Return _Permissions
        End Get
    End Property


    Public Sub New(ByVal Name As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerStoredProcedure.New(" & Name & ")", Me.GetType.ToString)
        End If
        ' The ValidName form is the collection key and the value bound in the DDL query.
        _Name = SQLServerDatasource.ValidName(Name)
        _dbConn = dbConn
    End Sub
End Class

Public Class SQLServerStoredProcedures
    Inherits IStoredProcedureCollection


    Default Public Overrides Property Item(ByVal key As String) As IStoredProcedureBase
        Get
            Return DirectCast(Dictionary(key), IStoredProcedureBase)
        End Get
        Set(ByVal Value As IStoredProcedureBase)
            ' Keys by Value.Name, ignoring key, and overwrites any entry with that name, whereas
            ' Add rejects a duplicate key.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As IStoredProcedureBase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As IStoredProcedureBase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Type 'P' rows are stored procedures; the connection is closed after the loop, so each
        ' later DDL call opens it again.
        oCommand.CommandText = "select name from sysobjects where type = 'P'"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader

        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerStoredProcedure(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                Me.Add(New SQLServerStoredProcedure(.GetString(0), dbConn))
            End With
        End While
        oDataReader.Close()
        dbConn.Close()
    End Sub

End Class
