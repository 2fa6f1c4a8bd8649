' Reads schema metadata from a SQL Server database over OLE DB and exposes it through the
' DataSchemaBase abstract types: permissions, indexes, columns and the data source that owns them.
' The data source holds one connection and builds each collection the first time its property is
' read, then caches it. A collection constructor opens the connection if needed, queries the
' system tables (sysprotects, sysindexes, syscolumns, systypes), turns each row into an item and,
' on its normal path, closes the connection again. Names pass through ValidName to gain brackets
' when they contain a space, and through DBName to lose them before being matched against catalog
' names. Index and column objects render CREATE text through their DDL properties, using the
' module's newline and "go" terminator.
Imports DataSchemaBase
Imports System.Diagnostics

''' <summary>
''' Permission entries for one object or one principal, keyed as object:permission:grantee, each
''' constructor filling the collection from sysprotects.
''' </summary>
Public Class SQLServerPermissions : Inherits IPermissionCollection

  ''' <summary>
  ''' The getter looks up the key exactly as given, while the setter ignores its key and stores
  ''' under the composite key built from the value, so a lookup only finds an entry when asked with
  ''' that composite form.
  ''' </summary>
  Overrides Property Item(ByVal key As String) As IPermissionBase
    Get
      Return CType(Dictionary(key), IPermissionBase)
    End Get
    Set(ByVal Value As IPermissionBase)
      ' For object Orders, permission select and grantee public the key is "Orders:select:public".
      Dictionary(Value.ObjectName & ":" & Value.PermissionName & ":" & Value.GranteeName) = Value
    End Set
  End Property

  Overrides Sub Add(ByVal Value As IPermissionBase)
    ' There is no duplicate handling here, unlike the index and field collections, so a repeated
    ' object/permission/grantee triple goes straight to the dictionary's own Add.
    Dictionary.Add(Value.ObjectName & ":" & Value.PermissionName & ":" & Value.GranteeName, Value)
  End Sub

  ''' <summary>
  ''' Stores under the caller's key; a later Item set for the same value would add a second entry
  ''' under the composite key.
  ''' </summary>
  Overrides Sub Add(ByVal Key As String, ByVal Value As IPermissionBase)
    Dictionary.Add(Key, Value)
  End Sub

  ''' <summary>
  ''' Lists every grantee and permission recorded in sysprotects for the table. spt_values is joined
  ''' twice with type 'T': V1 only requires protecttype to have a matching row, while V2 maps the
  ''' action number to its name, which is lowercased and becomes the permission name.
  ''' </summary>
  Public Sub New(ByVal Table As SQLServerTable, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    ' The connection is opened only when it is not already open, but it is closed at the end
    ' either way, so a caller that passed an open connection gets it back closed.
    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select user_name(P.UID) AS USERNAME, lower(V2.name) AS PERMISSION from sysprotects P, master.dbo.spt_values V1, master.dbo.spt_values V2 WHERE P.ID = OBJECT_ID('%1%') " & _
                        "  and P.protecttype = V1.number " & _
                        " and V1.type = 'T' " & _
                        " and P.action = V2.number " & _
                        " and V2.type = 'T'"

    ' Doubling single quotes keeps a name such as O'Brien inside the literal, giving
    ' OBJECT_ID('O''Brien').
    SQL = SQL.Replace("%1%", Replace(Table.Name, "'", "''"))

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        If SQLServerDatasource.TraceSettings.TraceInfo Then
          System.Diagnostics.Trace.WriteLine("Add SQLServerPermission(" & .GetString(0) & ")", Me.GetType().ToString)
        End If
        ' Column 1 is the permission name and column 0 the user name; the table's own name is the
        ' object for every row.
        Add(New SQLServerPermission(Table.Name, .GetString(1), .GetString(0)))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

  ''' <summary>
  ''' Same query and row handling as the table constructor, keyed on the procedure's name, without
  ''' per-row tracing.
  ''' </summary>
  Public Sub New(ByVal Proc As SQLServerStoredProcedure, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select user_name(P.UID) AS USERNAME, lower(V2.name) AS PERMISSION from sysprotects P, master.dbo.spt_values V1, master.dbo.spt_values V2 WHERE P.ID = OBJECT_ID('%1%') " & _
                        "  and P.protecttype = V1.number " & _
                        " and V1.type = 'T' " & _
                        " and P.action = V2.number " & _
                        " and V2.type = 'T'"

    SQL = SQL.Replace("%1%", Replace(Proc.Name, "'", "''"))

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        Add(New SQLServerPermission(Proc.Name, .GetString(1), .GetString(0)))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

  ''' <summary>
  ''' The filter is reversed here: rows are matched on user_name(P.UID) and the object name is
  ''' returned. isnull turns a row with no object (object_name gives NULL) into an empty string, so
  ''' GetString does not meet a DBNull.
  ''' </summary>
  Public Sub New(ByVal UserGroup As SQLServerUserGroup, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select isnull(object_name(P.ID), '') AS OBJECTNAME, lower(V2.name) AS PERMISSION from sysprotects P, master.dbo.spt_values V1, master.dbo.spt_values V2 WHERE user_name(P.UID) = '%1%' " & _
                        "  and P.protecttype = V1.number " & _
                        " and V1.type = 'T' " & _
                        " and P.action = V2.number " & _
                        " and V2.type = 'T'"

    SQL = SQL.Replace("%1%", Replace(UserGroup.Name, "'", "''"))

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        ' The group's own name becomes the grantee for every row read.
        Add(New SQLServerPermission(.GetString(0), .GetString(1), UserGroup.Name))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

  ''' <summary>
  ''' Same query as the user-group constructor; the user's name is both the filter and the grantee.
  ''' </summary>
  Public Sub New(ByVal User As SQLServerUser, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select isnull(object_name(P.ID), '') AS OBJECTNAME, lower(V2.name) AS PERMISSION from sysprotects P, master.dbo.spt_values V1, master.dbo.spt_values V2 WHERE user_name(P.UID) = '%1%' " & _
                        "  and P.protecttype = V1.number " & _
                        " and V1.type = 'T' " & _
                        " and P.action = V2.number " & _
                        " and V2.type = 'T'"

    SQL = SQL.Replace("%1%", Replace(User.Name, "'", "''"))

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        Add(New SQLServerPermission(.GetString(0), .GetString(1), User.Name))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

  ''' <summary>
  ''' Same query as the table constructor, keyed on the view's name.
  ''' </summary>
  Public Sub New(ByVal View As SQLServerView, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select user_name(P.UID) AS USERNAME, lower(V2.name) AS PERMISSION from sysprotects P, master.dbo.spt_values V1, master.dbo.spt_values V2 WHERE P.ID = OBJECT_ID('%1%') " & _
                        "  and P.protecttype = V1.number " & _
                        " and V1.type = 'T' " & _
                        " and P.action = V2.number " & _
                        " and V2.type = 'T'"

    SQL = SQL.Replace("%1%", Replace(View.Name, "'", "''"))

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        Add(New SQLServerPermission(View.Name, .GetString(1), .GetString(0)))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

End Class

''' <summary>
''' One index as read from sysindexes, with its key columns loaded from the catalog the first time
''' Fields is read.
''' </summary>
Public Class SQLServerIndex : Inherits IIndexBase


  Private _Name As String
  Private _TableName As String
  Private _Clustered As Boolean
  Private _Unique As Boolean
  Private _IgnoreDuplicates As Boolean

  Private _Fields As SQLServerFields

  ''' <summary>
  ''' Kept only so Fields can query the key columns later; it is the same connection the index
  ''' collection used.
  ''' </summary>
  Private _dbConn As System.Data.OleDb.OleDbConnection

  Overrides ReadOnly Property Name() As String
    Get
      Return _Name
    End Get
  End Property

  Overrides ReadOnly Property TableName() As String
    Get
      Return _TableName
    End Get
  End Property

  Overrides ReadOnly Property Clustered() As Boolean
    Get
      Return _Clustered
    End Get
  End Property

  Overrides ReadOnly Property Unique() As Boolean
    Get
      Return _Unique
    End Get
  End Property

  Overrides ReadOnly Property IgnoreDuplicates() As Boolean
    Get
      Return _IgnoreDuplicates
    End Get
  End Property

  ''' <summary>
  ''' For index IX_Name on Customers over LastName and FirstName, not unique or clustered, this
  ''' gives "CREATE NONCLUSTERED INDEX IX_Name ON Customers(LastName,FirstName)", a line feed, then
  ''' "go".
  ''' </summary>
  Overrides ReadOnly Property DDL() As String
    Get
      Dim sqlstr As String = "CREATE "

      If _Unique Then
        sqlstr += "UNIQUE "
      End If

      If _Clustered Then
        sqlstr += "CLUSTERED "
      Else
        sqlstr += "NONCLUSTERED "
      End If

      sqlstr += ("INDEX " & _Name)
      sqlstr += (" ON " & _TableName & "(")

      Dim pos As Integer

      Dim fld As SQLServerField
      ' Columns appear in the order Fields.Values enumerates them.
      For Each fld In Fields.Values
        sqlstr += fld.Name
        pos += 1

        ' pos counts the columns written so far, so the comma goes between items only: three
        ' columns give a,b,c, and an index with no columns gives "()".
        If (pos < Fields.Count) Then
          sqlstr += ","
        End If

      Next

      sqlstr += ")"
      ' NewLine returns a Char, which the concatenation turns into a one-character string.
      sqlstr += SQLServerDataSchemaMain.NewLine
      sqlstr += CommandTerminator()
      Return sqlstr
    End Get
  End Property

  ''' <summary>
  ''' The first read runs the SQLServerFields index queries; the result is cached, so later schema
  ''' changes are not seen through this object.
  ''' </summary>
  Overrides ReadOnly Property Fields() As IFieldCollection
    Get
      If _Fields Is Nothing Then
        _Fields = New SQLServerFields(Me, _dbConn)
      End If
      Return _Fields
    End Get
  End Property

  ''' <summary>
  ''' Names are kept in bracketed form when they contain a space; the field loader strips the index
  ''' name again with DBName before matching sysindexes.
  ''' </summary>
  Public Sub New(ByVal Name As String, ByVal TableName As String, ByVal dbConn As System.Data.OleDb.OleDbConnection)
    Me._Name = SQLServerDatasource.ValidName(Name)
    Me._TableName = SQLServerDatasource.ValidName(TableName)
    Me._dbConn = dbConn
  End Sub

End Class

''' <summary>
''' Every index in the database, read in a single query and keyed by index name.
''' </summary>
Public Class SQLServerIndexes : Inherits IIndexCollection

  Overrides Property Item(ByVal key As String) As IIndexBase
    Get
      Return CType(Dictionary(key), IIndexBase)
    End Get
    Set(ByVal Value As IIndexBase)
      ' Like the other collections, the setter keys by the value's Name and ignores the key
      ' argument.
      Dictionary(Value.Name) = Value
    End Set
  End Property

  Overrides Sub Add(ByVal Value As IIndexBase)
    If Not Dictionary.Contains(Value) Then
      ' A second index with a name already present raises ArgumentException, which is caught and
      ' only traced. Because the key is the bare index name, when two tables have indexes with the
      ' same name, only the first one read is kept.
      Try
        Dictionary.Add(Value.Name, Value)
      Catch xc As ArgumentException
        If SQLServerDatasource.TraceSettings.TraceError Then
          Trace.WriteLine("Duplicate index name : " & Value.Name, Me.GetType().ToString)
        End If
      End Try
    End If
  End Sub

  Overrides Sub Add(ByVal Key As String, ByVal Value As IIndexBase)
    Dictionary.Add(Key, Value)
  End Sub

  ''' <summary>
  ''' Each index gets the same connection, which is closed at the end; the index's field loader
  ''' reopens it when Fields is first read.
  ''' </summary>
  Public Sub New(ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    dbCmd = dbConn.CreateCommand
    ' INDID 0 is the row for a table's heap and INDID 255 the one for its text and image data,
    ' and status bit 64 marks statistics; none of them is an index, so they are left out.
    dbCmd.CommandText = "SELECT name, OBJECT_NAME(ID) FROM SYSINDEXES WHERE INDID > 0 AND INDID < 255 AND (STATUS & 64) = 0 "
    dbRdr = dbCmd.ExecuteReader
    While dbRdr.Read
      With dbRdr
        If SQLServerDatasource.TraceSettings.TraceInfo Then
          System.Diagnostics.Trace.WriteLine("Add SQLServerTable(" & .GetString(0) & ")", Me.GetType().ToString)
        End If
        ' Column 0 is the index name and column 1 the owning table's name from OBJECT_NAME(ID).
        Add(New SQLServerIndex(.GetString(0), .GetString(1), dbConn))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

End Class

''' <summary>
''' One column's type details, as read from syscolumns and systypes, and the column fragment of a
''' CREATE statement.
''' </summary>
Public Class SQLServerField : Inherits IFieldBase

  Private _Name As String
  Private _DataType As String
  Private _Datalength As Integer
  Private _DataPrecision As Integer
  Private _Scale As Integer
  Private _Nullable As Boolean

  Overrides ReadOnly Property Name() As String
    Get
      Return _Name
    End Get
  End Property

  Overrides ReadOnly Property DataType() As String
    Get
      Return _DataType
    End Get
  End Property

  Overrides ReadOnly Property DataLength() As Integer
    Get
      Return _Datalength
    End Get
  End Property

  Overrides ReadOnly Property Precision() As Integer
    Get
      Return _DataPrecision
    End Get
  End Property

  ''' <summary>
  ''' varchar of length 50, not nullable, gives "Name varchar(50) NOT NULL "; decimal with precision
  ''' 10 and scale 2, nullable, gives "Price decimal(10,2) NULL ". Types outside the cases, such as
  ''' int or datetime, get no size. The trailing space is always present.
  ''' </summary>
  Overrides ReadOnly Property DDL() As String
    Get
      Dim str As String = (_Name & " " & _DataType)

      ' The match is on the lowercased type, so "VarChar" still gets a length, but the type is
      ' written in its stored case.
      Select Case DataType.ToLower
        Case "char", "varbinary", "varchar"
          str += ("(" & _Datalength.ToString & ")")

        Case "nchar", "nvarchar"
          ' The length is in bytes, two to a character: nvarchar of length 100 gives nvarchar(50).
          str += ("(" & (_Datalength \ 2).ToString & ")")

        Case "decimal", "decimaln", "numeric", "numericn"
          str += ("(" & _DataPrecision.ToString & "," & _Scale.ToString & ")")

        Case "float", "floatn"
          ' float takes its precision alone: float(53).
          str += ("(" & _DataPrecision.ToString & ")")

      End Select

      If _Nullable Then
        str += " NULL "
      Else
        str += " NOT NULL "
      End If
      Return str
    End Get
  End Property

  Public Sub New(ByVal FieldName As String, ByVal DataType As String, ByVal Length As Integer, ByVal Precision As Integer, ByVal Scale As Integer, ByVal Nullable As Boolean)

    If SQLServerDatasource.TraceSettings.TraceInfo Then
      System.Diagnostics.Trace.WriteLine("SQLServerFields.New(" & FieldName & " , " & DataType & "...)", Me.GetType().ToString)
    End If

    ' A field name containing a space is stored bracketed, so the DDL is valid for it.
    _Name = SQLServerDatasource.ValidName(FieldName)
    _DataType = DataType
    _Datalength = Length
    _DataPrecision = Precision
    _Scale = Scale
    _Nullable = Nullable
  End Sub
End Class

''' <summary>
''' Columns of one table, view or index, keyed by column name.
''' </summary>
Public Class SQLServerFields : Inherits IFieldCollection

  Overrides Property Item(ByVal key As String) As IFieldBase
    Get
      Return CType(Dictionary(key), IFieldBase)
    End Get
    Set(ByVal Value As IFieldBase)
      Dictionary(Value.Name) = Value
    End Set
  End Property

  Overrides Sub Add(ByVal Value As IFieldBase)
    ' A repeated column name raises ArgumentException from Add, which is caught and traced,
    ' keeping the first column read.
    If Not Dictionary.Contains(Value) Then
      Try
        Dictionary.Add(Value.Name, Value)
      Catch xc As ArgumentException
        If SQLServerDatasource.TraceSettings.TraceError Then
          Trace.WriteLine("Duplicate field name : " & Value.Name, Me.GetType().ToString)
        End If
      End Try
    End If
  End Sub

  Overrides Sub Add(ByVal Key As String, ByVal Value As IFieldBase)
    Dictionary.Add(Key, Value)
  End Sub

  Public Sub New(ByVal Table As SQLServerTable, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    ' Nulls is status bit 8 converted to bit, so any nonzero result reads as True (nullable). The
    ' isnull defaults keep every column non-null for the typed getters, and those getters must
    ' match the catalog types: Int16 for length and prec, Int32 for scale.
    Dim SQL As String = "select distinct Column_name = isnull(c.name, 'NULL'), " & _
                        "  Type = t.name, " & _
                        " Length = isnull(c.length, 0) , " & _
                        "  Prec = isnull(c.prec, 0) , " & _
                        "  Scale = isnull(c.scale, 0) , " & _
                        " Nulls = convert(bit, (isnull(c.status,0) & 8)) " & _
                        "  from syscolumns c, systypes t " & _
                        "  where c.id = object_id('%1%') and c.xusertype = t.xusertype"

    SQL = SQL.Replace("%1%", Replace(Table.Name, "'", "''"))
    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader()

    While dbRdr.Read
      With dbRdr
        Me.Add(New SQLServerField(.GetString(0), .GetString(1), .GetInt16(2), .GetInt16(3), .GetInt32(4), .GetBoolean(5)))
      End With
    End While
    dbConn.Close()

  End Sub

  Public Sub New(ByVal View As SQLServerView, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    ' Same as the table query except that a missing type name comes back as an empty string.
    Dim SQL As String = "select distinct Column_name = isnull(c.name, 'NULL'), " & _
                        "  Type = isnull(t.name, '') , " & _
                        " Length = isnull(c.length, 0) , " & _
                        "  Prec = isnull(c.prec, 0) , " & _
                        "  Scale = isnull(c.scale, 0) , " & _
                        " Nulls = convert(bit, (isnull(c.status,0) & 8)) " & _
                        "  from syscolumns c, systypes t " & _
                        "  where c.id = object_id('%1%') and c.xusertype = t.xusertype"

    SQL = SQL.Replace("%1%", Replace(View.Name, "'", "''"))
    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader()

    While dbRdr.Read
      With dbRdr
        Me.Add(New SQLServerField(.GetString(0), .GetString(1), .GetInt16(2), .GetInt16(3), .GetInt32(4), .GetBoolean(5)))
      End With
    End While
    dbRdr.Close()
    dbConn.Close()

  End Sub

  ''' <summary>
  ''' Works in two steps: first read the index's indid and key count from sysindexes, then, for each
  ''' key position, ask index_col for the column name and load that column's details.
  ''' </summary>
  Public Sub New(ByVal Index As SQLServerIndex, ByVal dbConn As System.Data.OleDb.OleDbConnection)

    Dim dbCmd As System.Data.OleDb.OleDbCommand
    Dim dbRdr As System.Data.OleDb.OleDbDataReader

    Dim SQL As String = "select indid, keycnt from sysindexes where id = object_id('%1%') and name = '%2%'"
    SQL = SQL.Replace("%1%", Replace(Index.TableName, "'", "''"))
    ' sysindexes stores names without brackets, so "[My Index]" is matched as My Index.
    SQL = SQL.Replace("%2%", Replace(SQLServerDatasource.DBName(Index.Name), "'", "''"))

    If dbConn.State <> ConnectionState.Open Then
      dbConn.Open()
    End If

    dbCmd = dbConn.CreateCommand
    dbCmd.CommandText = SQL
    dbRdr = dbCmd.ExecuteReader

    Dim indid As Integer
    Dim keycnt As Integer

    ' With no sysindexes row the collection is left empty and the constructor returns at once,
    ' skipping the rest of the loading.
    If dbRdr.Read Then
      With dbRdr
        indid = .GetInt16(0)
        keycnt = .GetInt16(1)
      End With
    Else
      If SQLServerDatasource.TraceSettings.TraceError Then
        Trace.WriteLine("Index has no fields ...", Me.GetType().ToString)
      End If
      dbRdr.Close()
      Exit Sub
    End If
    dbRdr.Close()

    Dim SQL2 As String = "select distinct Column_name = isnull(c.name, 'NULL'), " & _
                         "  Type = isnull(t.name, '') , " & _
                         " Length = isnull(c.length, 0) , " & _
                         "  Prec = isnull(c.prec, 0) , " & _
                         "  Scale = isnull(c.scale, 0) , " & _
                         " Nulls = convert(bit, (isnull(c.status,0) & 8)) " & _
                         "  from syscolumns c, systypes t " & _
                         "  where c.id = object_id('%1%') and c.xusertype = t.xusertype " & _
                         "  and c.name = index_col('%1%', %2%, %3%) "

    SQL2 = SQL2.Replace("%1%", Replace(Index.TableName, "'", "''"))
    ' indid is an Integer converted to text by Replace: indid 2 on table Orders gives
    ' index_col('Orders', 2, %3%).
    SQL2 = SQL2.Replace("%2%", indid)

    ' keycnt is the number of key columns; with keycnt 2 the loop runs two queries with %3% set to
    ' 1 and 2, one column each, in key order.
    If indid > 0 AndAlso keycnt > 0 Then
      dbCmd = dbConn.CreateCommand

      For colnum As Integer = 1 To keycnt
        ' Replace gives a new string, so SQL2 keeps its %3% placeholder for the next column.
        dbCmd.CommandText = SQL2.Replace("%3%", colnum.ToString)

        dbRdr = dbCmd.ExecuteReader
        ' If index_col names no column of the table, that position is traced and skipped.
        If dbRdr.Read Then
          With dbRdr
            Add(New SQLServerField(.GetString(0), .GetString(1), .GetInt16(2), .GetInt16(3), .GetInt32(4), .GetBoolean(5)))
          End With
        Else
          If SQLServerDatasource.TraceSettings.TraceError Then
            Trace.WriteLine("Index has unknown field name...", Me.GetType().ToString)
          End If
        End If
        ' The reader is closed on each pass, since the connection can have only one open reader
        ' when the next ExecuteReader runs.
        dbRdr.Close()
      Next
    End If
    dbConn.Close()

  End Sub

End Class

''' <summary>
''' Entry point for the schema: it holds the connection and builds each collection on first access,
''' caching it for the life of the object.
''' </summary>
Public Class SQLServerDatasource : Inherits IDataSourceBase

  Private _dbconn As System.Data.OleDb.OleDbConnection
  Private _DatabaseName As String

  Private _Tables As SQLServerTables
  Private _StoredProcs As SQLServerStoredProcedures
  Private _Triggers As SQLServerTriggers
  Private _UserGroups As SQLServerUserGroups
  Private _Users As SQLServerUsers
  Private _Views As SQLServerViews
  Private _Indexes As SQLServerIndexes

  ''' <summary>
  ''' One switch, shared by all classes here, whose level is read from the application configuration
  ''' under the name SQLServerDataSchema and gates every Trace call.
  ''' </summary>
  Public Shared TraceSettings As New TraceSwitch("SQLServerDataSchema", "SQL Server data schema")
  ''' <summary>
  ''' Brackets a name when it has a space after its first character and no "[" yet: "Order Details"
  ''' becomes "[Order Details]", "[Order Details]" is unchanged, and a name whose only space is its
  ''' first character is left as is.
  ''' </summary>
  Public Shared Function ValidName(ByVal NameIn As String) As String

    If NameIn.IndexOf(" ") > 0 AndAlso NameIn.IndexOf("[") = -1 Then
      Return "[" & NameIn & "]"
    Else
      Return NameIn
    End If

  End Function
  ''' <summary>
  ''' Removes every bracket only when both "[" and "]" appear: "[Order Details]" becomes Order
  ''' Details, while "a[b" is returned unchanged.
  ''' </summary>
  Public Shared Function DBName(ByVal NameIn As String) As String

    If NameIn.IndexOf("[") > -1 AndAlso NameIn.IndexOf("]") > -1 Then
      Return NameIn.Replace("[", "").Replace("]", "")
    Else
      Return NameIn
    End If

  End Function

  ''' <summary>
  ''' Built once from the current connection; reading it again returns the cached collection without
  ''' querying.
  ''' </summary>
  Overrides ReadOnly Property Indexes() As IIndexCollection
    Get
      If _Indexes Is Nothing Then
        _Indexes = New SQLServerIndexes(_dbconn)
      End If
      Return _Indexes
    End Get
  End Property

  Overrides ReadOnly Property StoredProcedures() As IStoredProcedureCollection
    Get
      If _StoredProcs Is Nothing Then
        _StoredProcs = New SQLServerStoredProcedures(_dbconn)
      End If
      Return _StoredProcs
    End Get
  End Property

  Overrides ReadOnly Property Tables() As ITableCollection
    Get
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.Tables Get()", Me.GetType().ToString)
      End If
      If _Tables Is Nothing Then
        _Tables = New SQLServerTables(_dbconn)
      End If
      Return _Tables
    End Get
  End Property

  Overrides ReadOnly Property Triggers() As ITriggerCollection
    Get
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.Triggers Get()", Me.GetType().ToString)
      End If
      If _Triggers Is Nothing Then
        _Triggers = New SQLServerTriggers(_dbconn)
      End If
      Return _Triggers
    End Get
  End Property

  Overrides ReadOnly Property UserGroups() As IUserGroupCollection
    Get
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.UserGroups Get()", Me.GetType().ToString)
      End If
      If _UserGroups Is Nothing Then
        _UserGroups = New SQLServerUserGroups(_dbconn)
      End If
      Return _UserGroups
    End Get
  End Property

  Overrides ReadOnly Property Users() As IUserCollection
    Get
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.Users Get()", Me.GetType().ToString)
      End If
      If _Users Is Nothing Then
        _Users = New SQLServerUsers(_dbconn)
      End If
      Return _Users
    End Get
  End Property

  Overrides ReadOnly Property Views() As IViewCollection
    Get
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.Views Get()", Me.GetType().ToString)
      End If
      If _Views Is Nothing Then
        _Views = New SQLServerViews(_dbconn)
      End If
      Return _Views
    End Get
  End Property

  ''' <summary>
  ''' Replaces the connection object only; collections already cached keep their data, and indexes
  ''' already built still hold the previous connection.
  ''' </summary>
  Overrides WriteOnly Property ConnectionString() As String
    Set(ByVal Value As String)
      If TraceSettings.TraceInfo Then
        Trace.WriteLine("SQLServerDatasource.ConnectionString set", Me.GetType().ToString)
      End If
      _dbconn = New System.Data.OleDb.OleDbConnection(Value)
    End Set
  End Property

  ''' <summary>
  ''' Each Supports property returns True, so callers may read every collection.
  ''' </summary>
  Overrides ReadOnly Property SupportsStoredProcedures() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsTables() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsTriggers() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsIndexes() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsUserGroups() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsUsers() As Boolean
    Get
      Return True
    End Get
  End Property

  Overrides ReadOnly Property SupportsViews() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' The string is handed to OleDbConnection, so it must be in the OLE DB connection string form.
  ''' </summary>
  Public Sub New(ByVal ODBCConnectionString As String, ByVal Databasename As String)

    If TraceSettings.TraceInfo Then
      System.Diagnostics.Trace.WriteLine("SQLServerDatasource.New(<connection string> , " & Databasename & ")", Me.GetType().ToString)
    End If

    Me._DatabaseName = Databasename
    Me._dbconn = New System.Data.OleDb.OleDbConnection(ODBCConnectionString)
  End Sub

  ''' <summary>
  ''' Leaves the connection unset until ConnectionString is assigned; every collection constructor
  ''' reads dbConn.State first, so reading a collection before that cannot succeed.
  ''' </summary>
  Public Sub New()

  End Sub

End Class

''' <summary>
''' Text helpers the DDL properties use when composing statements.
''' </summary>
Module SQLServerDataSchemaMain

  ''' <summary>
  ''' A bare line feed, with no carriage return, ends each DDL line.
  ''' </summary>
  Public Function NewLine() As Char
    Return ControlChars.Lf
  End Function

  ''' <summary>
  ''' Only writes a trace line when info tracing is on.
  ''' </summary>
  Public Sub Main()
    If SQLServerDatasource.TraceSettings.TraceInfo Then
      Trace.WriteLine("SQLServerDataSchemaMain.Main()", "SQLServerDataSchemaMain")
    End If
  End Sub


  ''' <summary>
  ''' The batch separator appended after each CREATE INDEX statement, so the generated script can be
  ''' run batch by batch.
  ''' </summary>
  Public Function CommandTerminator() As String
    Return "go"
  End Function

End Module
