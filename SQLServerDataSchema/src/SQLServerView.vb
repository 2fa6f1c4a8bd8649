' Models views and the collection that lists them from sysobjects. SQLServerViews makes a
' SQLServerView for each row with the shared connection and then closes it. Each view builds its
' field and permission collections on first use and reads its definition text from syscomments in
' DDL.
Imports DataSchemaBase
Imports System.Text
Imports System.Diagnostics

Public Class SQLServerView
    Inherits IViewBase

    ''' <summary>
    ''' Shared with the collection and passed on to the field and permission collections.
    ''' </summary>
    Private _dbConn As System.Data.OleDb.OleDbConnection

    Private _Name As String
    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Private _Fields As SQLServerFields
    Public Overrides ReadOnly Property Fields() As IFieldCollection
        Get
            If _Fields Is Nothing Then
                ' Built once and cached with this view as owner, the same field collection type a
                ' table uses.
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
            ' Opened only if needed; the Finally below closes it whatever its state on entry.
            If _dbConn.State <> ConnectionState.Open Then
                _dbConn.Open()
            End If
            ' syscomments may split one definition across several rows. Ordering by colid
            ' joins them back in sequence, with NewLine appended after each row. An encrypted
            ' view's text is NULL, read as an empty row.
            Dim sSQL As String = "SELECT isnull(syscomments.TEXT, '') FROM syscomments, SYSOBJECTS Where SYSOBJECTS.ID = SYSCOMMENTS.ID " & _
                                                        " AND SYSOBJECTS.NAME = ? ORDER BY SYSCOMMENTS.COLID"
            Dim sb As New StringBuilder
            Dim oCommand As System.Data.OleDb.OleDbCommand = _dbConn.CreateCommand
            oCommand.CommandText = sSQL
            ' Unlike procedure and trigger DDL, the bound name is _Name passed through
            ' SQLServerDatasource.DBName, not the stored ValidName form; OleDb binds it to the ?
            ' by position.
            oCommand.Parameters.AddWithValue("@name", SQLServerDatasource.DBName(_Name))
            Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
            Try
                While oDataReader.Read
                    sb.Append(oDataReader.GetString(0))
                    sb.Append(SQLServerDataSchemaMain.NewLine)
                End While
                ' For chunks A and B the result is A, NewLine, B, NewLine, CommandTerminator,
                ' NewLine; with no matching row it is only the terminator and NewLine.
                sb.Append(SQLServerDataSchemaMain.CommandTerminator)
                sb.Append(SQLServerDataSchemaMain.NewLine)
            Finally
                oDataReader.Close()
                _dbConn.Close()
            End Try
            Return sb.ToString
        End Get
    End Property

    Public Sub New(ByVal ViewName As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerView.New(" & ViewName & ")", Me.GetType.ToString)
        End If
        _dbConn = dbConn
        ' The ValidName form is the collection key and the name DBName converts for the catalog
        ' query.
        _Name = SQLServerDatasource.ValidName(ViewName)
    End Sub
End Class

Public Class SQLServerViews
    Inherits IViewCollection

    Default Public Overrides Property Item(ByVal key As String) As IViewBase
        Get
            Return DirectCast(Dictionary(key), IViewBase)
        End Get
        Set(ByVal Value As IViewBase)
            ' Keys by Value.Name, ignoring key, replacing any view of that name; Add rejects a
            ' duplicate.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As IViewBase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As IViewBase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If


        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Type 'V' rows are views; the connection is closed after the loop, so each DDL call
        ' reopens it.
        oCommand.CommandText = "select name from sysobjects where type = 'V'"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader

        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerView(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                Me.Add(New SQLServerView(.GetString(0), dbConn))
            End With
        End While
        dbConn.Close()
    End Sub

End Class
