' Represents one grant of a permission on a database object to a grantee and renders it as a GRANT
' statement. The object and grantee names pass through SQLServerDatasource.ValidName in the
' constructor, while the permission text is stored as given.
Imports DataSchemaBase
Imports System.Diagnostics


Public Class SQLServerPermission
    Inherits IPermissionBase


    Private _ObjectName As String
    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return _ObjectName
        End Get
    End Property

    Private _PermissionName As String
    Public Overrides ReadOnly Property PermissionName() As String
        Get
            Return _PermissionName
        End Get
    End Property

    Private _GranteeName As String

    Public Overrides ReadOnly Property GranteeName() As String
        Get
            Return _GranteeName
        End Get
    End Property


    Public Overrides ReadOnly Property DDL() As String
        Get
            Dim Result As String
            ' With permission SELECT, object orders and grantee sales as stored, the result is
            ' "GRANT SELECT ON orders TO sales", then NewLine, then CommandTerminator, with
            ' nothing after the terminator.
            Result = "GRANT " & _PermissionName & " ON " & _ObjectName & " TO " & _GranteeName
            Result &= SQLServerDataSchemaMain.NewLine
            Result &= SQLServerDataSchemaMain.CommandTerminator
            Return Result
        End Get
    End Property


    Public Sub New(ByVal ObjectName As String, ByVal PermissionType As String, ByVal GranteeName As String)
        If SQLServerDatasource.TraceSettings.TraceInfo Then
            Trace.WriteLine("SQLServerPermissions.New(" & ObjectName & " , " & PermissionType & "," & GranteeName & ")", Me.GetType.ToString)
        End If
        _ObjectName = SQLServerDatasource.ValidName(ObjectName)
        ' Kept exactly as passed, unlike the two names.
        _PermissionName = PermissionType
        _GranteeName = SQLServerDatasource.ValidName(GranteeName)
    End Sub
End Class
