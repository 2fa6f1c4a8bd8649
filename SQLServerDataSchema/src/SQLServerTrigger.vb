' Models triggers and the collection that lists every trigger in the database from sysobjects. The
' collection makes a SQLServerTrigger for each row with the shared connection and then closes it.
' Each trigger's DDL later reopens the connection and rebuilds its source text from syscomments.
Imports DataSchemaBase
Imports System.Text
Imports System.Diagnostics


Public Class SQLServerTrigger
    Inherits ITriggerbase

    Private _Name As String
    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Private _TriggerType As ITriggerbase.TriggerTypes

    Public Overrides ReadOnly Property TriggerType() As ITriggerbase.TriggerTypes
        Get
            Return _TriggerType
        End Get
    End Property

    Private _dbConn As System.Data.OleDb.OleDbConnection

    Public Overrides ReadOnly Property DDL() As String
        Get
            ' Opened only if needed; the Finally below closes it regardless of its state on entry.
            If _dbConn.State <> ConnectionState.Open Then
                _dbConn.Open()
            End If
            ' Chunks are joined in colid order, each followed by NewLine; a NULL (encrypted) text
            ' is read as an empty chunk.
            Dim sSQL As String = "SELECT isnull(syscomments.TEXT, '') FROM syscomments, SYSOBJECTS Where SYSOBJECTS.ID = SYSCOMMENTS.ID " & _
                                                        " AND SYSOBJECTS.NAME = ? ORDER BY SYSCOMMENTS.COLID"
            Dim sb As New StringBuilder
            Dim oCommand As System.Data.OleDb.OleDbCommand = _dbConn.CreateCommand
            oCommand.CommandText = sSQL
            ' Bound by position to the ?; the name passed here has no effect in OleDb.
            oCommand.Parameters.AddWithValue("@name", _Name)
            Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
            Try
                While oDataReader.Read
                    sb.Append(oDataReader.GetString(0))
                    sb.Append(SQLServerDataSchemaMain.NewLine)
                End While
            Finally
                oDataReader.Close()
                _dbConn.Close()
            End Try
            ' The terminator is appended after the reader and connection close, and no NewLine
            ' follows it: for chunks A and B the result is A, NewLine, B, NewLine,
            ' CommandTerminator. With no matching row only the terminator remains.
            sb.Append(SQLServerDataSchemaMain.CommandTerminator)
            Return sb.ToString
        End Get
    End Property


    Public Sub New(ByVal name As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerTrigger.New(" & name & ")", Me.GetType.ToString)
        End If
        ' The ValidName form is the collection key and the value looked up in syscomments by DDL.
        _Name = SQLServerDatasource.ValidName(name)
        _dbConn = dbConn
    End Sub

End Class

Public Class SQLServerTriggers
    Inherits ITriggerCollection

    Default Public Overrides Property Item(ByVal key As String) As ITriggerbase
        Get
            Return DirectCast(Dictionary(key), ITriggerbase)
        End Get
        Set(ByVal Value As ITriggerbase)
            ' Keys by Value.Name, ignoring key, and overwrites a trigger of that name; Add rejects
            ' a duplicate.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As ITriggerbase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As ITriggerbase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Type 'TR' rows are triggers; triggers of all tables land in this one collection, keyed
        ' only by name.
        oCommand.CommandText = "select name from sysobjects where type = 'TR'"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader

        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerTrigger(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                Me.Add(New SQLServerTrigger(.GetString(0), dbConn))
            End With
        End While
        oDataReader.Close()
        dbConn.Close()
    End Sub

End Class
