' Models database users and groups, which SQL Server keeps together in sysusers, and renders each
' as a system procedure call. SQLServerUsers lists users and SQLServerUserGroups lists groups. A
' SQLServerUserGroup fetches its members through the second SQLServerUsers constructor the first
' time Members is read. Users and groups both build their permission collections lazily, and every
' query opens the shared connection if needed and closes it once its rows are read.
Imports DataSchemaBase
Imports System.Text
Imports System.Diagnostics


Public Class SQLServerUser
    Inherits IUserBase

    Private _Name As String

    ''' <summary>
    ''' Used here only to build the Permissions collection.
    ''' </summary>
    Private _dbConn As System.Data.OleDb.OleDbConnection

    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public Overrides ReadOnly Property DDL() As String
        Get
            Dim Result As String
            ' For _Name "sales", the result is "sp_adduser 'sales'" then NewLine then
            ' CommandTerminator then NewLine, so several users join one batch to a line.
            Result = "sp_adduser '" & _Name & "'"
            Result &= SQLServerDataSchemaMain.NewLine
            Result &= SQLServerDataSchemaMain.CommandTerminator
            Result &= SQLServerDataSchemaMain.NewLine
            Return Result
        End Get
    End Property

    Private _Permissions As SQLServerPermissions
    Public Overrides ReadOnly Property Permissions() As IPermissionCollection
        Get
            If _Permissions Is Nothing Then
                ' Created on first access and cached, with this user as owner and the shared
                ' connection.
                _Permissions = New SQLServerPermissions(Me, _dbConn)
            End If
            Return _Permissions
        End Get
    End Property

    Public Sub New(ByVal Username As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerUser.New(" & Username & ")", Me.GetType.ToString)
        End If
        ' The ValidName form is both the collection key and the text quoted in DDL.
        _Name = SQLServerDatasource.ValidName(Username)
        _dbConn = dbConn
    End Sub

End Class


Public Class SQLServerUsers
    Inherits IUserCollection


    Default Public Overrides Property Item(ByVal key As String) As IUserBase
        Get
            Return DirectCast(Dictionary(key), IUserBase)
        End Get
        Set(ByVal Value As IUserBase)
            ' Keys by Value.Name, ignoring key, and replaces any entry of that name; Add rejects a
            ' duplicate.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As IUserBase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As IUserBase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Rows with gid 0, and members of a group (their gid is the group's uid), go here. A
        ' group's own row, whose uid is its gid, goes to SQLServerUserGroups, so each sysusers
        ' row is in exactly one of the two collections.
        oCommand.CommandText = "select name from sysusers where gid = 0 or uid <> gid"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerUser(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                Me.Add(New SQLServerUser(.GetString(0), dbConn))
            End With
        End While
        dbConn.Close()
    End Sub

    Public Sub New(ByVal Group As SQLServerUserGroup, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        ' Joins sysusers with itself. g is a group row whose name matches the parameter with LIKE,
        ' so wildcards in the name can match several groups. u is a row whose gid is g's uid but
        ' that is not itself a group row. Only g rows with a uid above 16383 or equal to 0
        ' qualify, and DISTINCT drops a name reached through more than one matching g.
        Dim psSQLGroupMember As String = "select distinct u.name from sysusers u, sysusers g where g.name like ? and g.uid = u.gid and (g.uid > 16383 or g.uid = 0) and u.uid != u.gid"

        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        oCommand.CommandText = psSQLGroupMember
        ' Group.Name is the ValidName form from the group's constructor, bound by position to the
        ' ? of the LIKE.
        oCommand.Parameters.AddWithValue("@name", Group.Name)
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerUser(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                ' Members become new SQLServerUser objects, separate from those in the collection
                ' of all users.
                Me.Add(New SQLServerUser(.GetString(0), dbConn))
            End With
        End While
        dbConn.Close()
    End Sub
End Class

Public Class SQLServerUserGroup
    Inherits IUserGroupBase

    Private _Name As String
    Public Overrides ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' The group runs no query itself; this connection is handed to its permission and member
    ''' collections.
    ''' </summary>
    Private _dbConn As System.Data.OleDb.OleDbConnection

    Public Overrides ReadOnly Property DDL() As String
        Get
            Dim Result As String
            ' For _Name "sales", the result is "sp_addgroup 'sales'" then NewLine then
            ' CommandTerminator then NewLine.
            Result = "sp_addgroup '" & _Name & "'"
            Result &= SQLServerDataSchemaMain.NewLine
            Result &= SQLServerDataSchemaMain.CommandTerminator
            Result &= SQLServerDataSchemaMain.NewLine
            Return Result
        End Get
    End Property

    Private _Permissions As SQLServerPermissions
    Public Overrides ReadOnly Property Permissions() As IPermissionCollection
        Get
            If _Permissions Is Nothing Then
                ' Built on first access with this group as owner and then cached.
                _Permissions = New SQLServerPermissions(Me, _dbConn)
            End If
            Return _Permissions
        End Get
    End Property


    Private _Members As SQLServerUsers
    Public Overrides ReadOnly Property Members() As IUserCollection
        Get
            If _Members Is Nothing Then
                ' Queried on first access through the group-member constructor and then cached, so
                ' later changes to membership are not seen by this object.
                _Members = New SQLServerUsers(Me, _dbConn)
            End If
            Return _Members
        End Get
    End Property

    Public Sub New(ByVal GroupName As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerUserGroup.New(" & GroupName & ")", Me.GetType.ToString)
        End If
        ' This ValidName form is what the member query matches with LIKE.
        _Name = SQLServerDatasource.ValidName(GroupName)
        _dbConn = dbConn
    End Sub
End Class

Public Class SQLServerUserGroups
    Inherits IUserGroupCollection


    Default Public Overrides Property Item(ByVal key As String) As IUserGroupBase
        Get
            Return DirectCast(Dictionary(key), IUserGroupBase)
        End Get
        Set(ByVal Value As IUserGroupBase)
            ' Keys by Value.Name, not key, overwriting a group of that name; Add rejects a
            ' duplicate.
            Dictionary(Value.Name) = Value
        End Set
    End Property

    Public Overrides Sub Add(ByVal Value As IUserGroupBase)
        Dictionary.Add(Value.Name, Value)
    End Sub

    Public Overrides Sub Add(ByVal Key As String, ByVal Value As IUserGroupBase)
        Dictionary.Add(Key, Value)
    End Sub

    Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)
        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If
        Dim oCommand As System.Data.OleDb.OleDbCommand = dbConn.CreateCommand
        ' Complement of the query used for users: a group's own row has its uid as its gid.
        oCommand.CommandText = "select name from sysusers where gid <> 0 and uid = gid"
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = oCommand.ExecuteReader
        While oDataReader.Read
            With oDataReader
                If SQLServerDatasource.TraceSettings.TraceInfo Then
                    Trace.WriteLine("Add SQLServerUserGroup(" & .GetString(0) & ")", Me.GetType.ToString)
                End If
                ' Each group row becomes a SQLServerUserGroup sharing dbConn; no member query runs
                ' until Members is read.
                Me.Add(New SQLServerUserGroup(.GetString(0), dbConn))
            End With
        End While
        dbConn.Close()
    End Sub
End Class
