''' <summary>
''' The base classes of a schema provider. The tool loads a provider by file and type name and
''' reads the database only through these. They are classes, despite their I-names, because the
''' providers inherit them.
''' </summary>
Public MustInherit Class IDataSourceBase

    ''' <summary>
    ''' Each collection property yields one kind of schema object, keyed by name; the tool's tree
    ''' shows top nodes for Tables, Stored Procedures, Users, User Groups and Views, each filled
    ''' from its collection.
    ''' </summary>
    Public MustOverride ReadOnly Property Tables() As ITableCollection
    Public MustOverride ReadOnly Property StoredProcedures() As IStoredProcedureCollection
    Public MustOverride ReadOnly Property Triggers() As ITriggerCollection
    Public MustOverride ReadOnly Property Users() As IUserCollection
    Public MustOverride ReadOnly Property UserGroups() As IUserGroupCollection
    Public MustOverride ReadOnly Property Views() As IViewCollection
    Public MustOverride ReadOnly Property Indexes() As IIndexCollection

    ''' <summary>
    ''' The connection string can only be set, never read back. The collection properties read the
    ''' database through it, so it is set before any of them is asked for, as the tests' Provider
    ''' helper does.
    ''' </summary>
    Public MustOverride WriteOnly Property ConnectionString() As String

    ''' <summary>
    ''' The Supports flags pair one to one with the seven collection properties above and say which
    ''' of them the provider fills.
    ''' </summary>
    Public MustOverride ReadOnly Property SupportsTables() As Boolean
    Public MustOverride ReadOnly Property SupportsStoredProcedures() As Boolean
    Public MustOverride ReadOnly Property SupportsTriggers() As Boolean
    Public MustOverride ReadOnly Property SupportsIndexes() As Boolean
    Public MustOverride ReadOnly Property SupportsUserGroups() As Boolean
    Public MustOverride ReadOnly Property SupportsUsers() As Boolean
    Public MustOverride ReadOnly Property SupportsViews() As Boolean

End Class

''' <summary>
''' A table's DDL is its CREATE TABLE batch. The field DDLs are joined by a comma and line feed, the
''' batch is closed by go, and each grant's DDL follows on its own line.
''' </summary>
Public MustInherit Class ITableBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Fields() As IFieldCollection
    Public MustOverride ReadOnly Property Permissions() As IPermissionCollection
    Public MustOverride ReadOnly Property DDL() As String
    Public MustOverride Sub DataExtract(ByVal OutputFile As System.IO.File)
End Class

''' <summary>
''' A view has fields and grants like a table but no data extract. Its DDL is the stored view text
''' with a line feed and go, and is only that closing go when the text is NULL.
''' </summary>
Public MustInherit Class IViewBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Fields() As IFieldCollection
    Public MustOverride ReadOnly Property Permissions() As IPermissionCollection
    Public MustOverride ReadOnly Property DDL() As String
End Class

''' <summary>
''' Stored procedures carry grants and DDL only; they have no fields of their own.
''' </summary>
Public MustInherit Class IStoredProcedureBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Permissions() As IPermissionCollection
    Public MustOverride ReadOnly Property DDL() As String
End Class

Public MustInherit Class IUserBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Permissions() As IPermissionCollection
    Public MustOverride ReadOnly Property DDL() As String
End Class

''' <summary>
''' Members holds the users that belong to the group, in a user collection keyed by user name.
''' </summary>
Public MustInherit Class IUserGroupBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property Permissions() As IPermissionCollection
    Public MustOverride ReadOnly Property DDL() As String
    Public MustOverride ReadOnly Property Members() As IUserCollection
End Class

Public MustInherit Class ITriggerbase

    ''' <summary>
    ''' TriggerTypes names the statement that fires a trigger: insert, update or delete.
    ''' </summary>
    Public Enum TriggerTypes
        Insert
        Update
        Delete
    End Enum

    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property DDL() As String
    Public MustOverride ReadOnly Property TriggerType() As TriggerTypes
End Class

''' <summary>
''' An index names its table by name, not by a table object; Fields holds its key columns, and DDL
''' is the CREATE INDEX statement over them.
''' </summary>
Public MustInherit Class IIndexBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property TableName() As String
    Public MustOverride ReadOnly Property Clustered() As Boolean
    Public MustOverride ReadOnly Property Unique() As Boolean
    Public MustOverride ReadOnly Property IgnoreDuplicates() As Boolean
    Public MustOverride ReadOnly Property DDL() As String
    Public MustOverride ReadOnly Property Fields() As IFieldCollection
End Class

''' <summary>
''' A field's DDL joins name, type with its size where the type takes one, and NULL or NOT NULL,
''' with a trailing space, for example Price decimal(10,2) NOT NULL.
''' </summary>
Public MustInherit Class IFieldBase
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property DataType() As String
    Public MustOverride ReadOnly Property DataLength() As Integer
    Public MustOverride ReadOnly Property Precision() As Integer
    Public MustOverride ReadOnly Property DDL() As String
End Class

''' <summary>
''' In its collections a permission is keyed as object:permission:grantee, with an empty object part
''' for a statement permission such as create table; its DDL is one GRANT line closed by go.
''' </summary>
Public MustInherit Class IPermissionBase
    Public MustOverride ReadOnly Property ObjectName() As String
    Public MustOverride ReadOnly Property PermissionName() As String
    Public MustOverride ReadOnly Property GranteeName() As String
    Public MustOverride ReadOnly Property DDL() As String
End Class

''' <summary>
''' The objects of one kind, keyed by name. Values hands out the objects for the callers' loops.
''' </summary>
Public MustInherit Class SchemaCollection(Of T)
    Inherits DictionaryBase

    ''' <summary>
    ''' Item and both Add overloads are left to each provider's collection, which forms the keys;
    ''' the one-argument Add is given no key, so the collection forms it from the value.
    ''' </summary>
    Default Public MustOverride Property Item(ByVal key As String) As T
    Public MustOverride Sub Add(ByVal Value As T)
    Public MustOverride Sub Add(ByVal Key As String, ByVal Value As T)

    ''' <summary>
    ''' Values comes straight from the DictionaryBase's inner Hashtable, so its order is neither
    ''' insertion nor name order; the tests sort keys before comparing for that reason.
    ''' </summary>
    Public ReadOnly Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property

End Class

''' <summary>
''' One empty subclass per object kind, so each typed property above names a distinct type while all
''' of them share SchemaCollection's members.
''' </summary>
Public MustInherit Class ITableCollection : Inherits SchemaCollection(Of ITableBase) : End Class
Public MustInherit Class IViewCollection : Inherits SchemaCollection(Of IViewBase) : End Class
Public MustInherit Class IStoredProcedureCollection : Inherits SchemaCollection(Of IStoredProcedureBase) : End Class
Public MustInherit Class ITriggerCollection : Inherits SchemaCollection(Of ITriggerbase) : End Class
Public MustInherit Class IUserCollection : Inherits SchemaCollection(Of IUserBase) : End Class
Public MustInherit Class IUserGroupCollection : Inherits SchemaCollection(Of IUserGroupBase) : End Class
Public MustInherit Class IIndexCollection : Inherits SchemaCollection(Of IIndexBase) : End Class
Public MustInherit Class IFieldCollection : Inherits SchemaCollection(Of IFieldBase) : End Class
Public MustInherit Class IPermissionCollection : Inherits SchemaCollection(Of IPermissionBase) : End Class
