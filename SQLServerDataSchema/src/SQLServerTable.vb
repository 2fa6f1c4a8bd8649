' Models user tables and the collection that lists them from sysobjects. SQLServerTables runs one
' catalog query, makes a SQLServerTable for each row with the shared connection, and closes it.
' Each table builds its field and permission collections on first use and joins them in DDL into a
' CREATE TABLE statement followed by its GRANT statements.
Imports DataSchemaBase
Imports System.IO
Imports System.Diagnostics
Imports System.Text

Public Class SQLServerTable
    Inherits ITableBase

    Private _Name As String
    ''' <summary>
    ''' Shared with the collection and with every field and permission collection this table
    ''' creates.
    ''' </summary>
    Private _dbConn As System.Data.OleDb.OleDbConnection

    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property


    Private _Fields As SQLServerFields
    Public Overrides ReadOnly Property Fields() As IFieldCollection
        Get
            If _Fields Is Nothing Then
                ' Built once and cached; DDL reads Fields.Count on every loop pass, and the cache
                ' keeps that from re-querying.
                _Fields = New SQLServerFields(Me, _dbConn)
            End If
            Return _Fields
        End Get
    End Property

    Private _Permissions As SQLServerPermissions
    Public Overrides ReadOnly Property Permissions() As IPermissionCollection
        Get
            If _Permissions Is Nothing Then
                _Permissions = New SQLServerPermissions(Me, _dbConn)
            End If
            Return _Permissions
        End Get
    End Property


    Public Overrides ReadOnly Property DDL() As String
        Get
            Dim sbDDL As New StringBuilder
            sbDDL.Append("CREATE TABLE ")
            sbDDL.Append(_Name)
            sbDDL.Append(SQLServerDataSchemaMain.NewLine)
            sbDDL.Append("(")
            Dim intCounter As Integer
            Dim oField As SQLServerField
            ' Each item is cast to SQLServerField, so a Fields entry of another type throws
            ' InvalidCastException.
            For Each oField In Me.Fields.Values
                sbDDL.Append(oField.DDL)
                intCounter += 1
                ' Commas go after all but the last field: with three fields, counters 1 and 2 get
                ' one and 3 does not. With no fields the output is "(" followed directly by ")".
                If intCounter < Me.Fields.Count Then
                    sbDDL.Append(",")
                End If
                sbDDL.Append(SQLServerDataSchemaMain.NewLine)
            Next
            sbDDL.Append(")")
            sbDDL.Append(SQLServerDataSchemaMain.NewLine)
            sbDDL.Append(SQLServerDataSchemaMain.CommandTerminator)
            sbDDL.Append(SQLServerDataSchemaMain.NewLine)

            Dim oPermission As IPermissionBase
            For Each oPermission In Me.Permissions.Values
                ' Each grant's DDL ends with CommandTerminator and no NewLine, so the NewLine here
                ' puts the next grant on its own line.
                sbDDL.Append(oPermission.DDL)
                sbDDL.Append(SQLServerDataSchemaMain.NewLine)
            Next
            Return sbDDL.ToString
        End Get
    End Property

    Public Overrides Sub DataExtract(ByVal OutputFile As System.IO.File)
        Dim reader As System.Data.OleDb.OleDbDataReader
        If _dbConn.State <> ConnectionState.Open Then
            _dbConn.Open()
        End If
        Dim command As System.Data.OleDb.OleDbCommand = _dbConn.CreateCommand
        command.CommandText = "SELECT * FROM " & _Name
        reader = command.ExecuteReader
        While reader.Read
        End While
        _dbConn.Close()
    End Sub

    Public Sub New(ByVal Name As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerTable.New(" & Name & ")", Me.GetType.ToString)
        End If
        ' The ValidName result is both the collection key and the name written after CREATE TABLE.
        _Name = SQLServerDatasource.ValidName(Name)
        _dbConn = dbConn
    End Sub
End Class

Public Class SQLServerTables
    Inherits ITableCollection


    Default Public Overrides Property Item(ByVal key As String) As ITableBase
        Get
            Return DirectCast(Dictionary(key), ITableBase)
        End Get
        Set(ByVal Value As ITableBase)
            ' Keys by Value.Name, not by key, replacing any table of that name; Add instead
            ' rejects a duplicate.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As ITableBase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As ITableBase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Type 'U' rows are user tables; one SQLServerTable is made per row, all sharing dbConn.
        oCommand.CommandText = "select name from sysobjects where type = 'U'"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader

        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerTable(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                Me.Add(New SQLServerTable(.GetString(0), dbConn))
            End With
        End While
        oDataReader.Close()
        dbConn.Close()
    End Sub

End Class
