''' <summary>
''' The provider's jobs on the stand-in's Sample database (stubs/SQLServer/sample.sql), through
''' IDataSourceBase as the tool reaches it.
''' </summary>
Public Class ProviderTests

    ''' <summary>
    ''' Line feed alone, as the provider ends its lines.
    ''' </summary>
    Private Shared ReadOnly Lf As String = ControlChars.Lf

    <Fact>
    Public Sub TablesHoldTheirFieldsPermissionsAndCreateTableWithGrants()
        ' Tables are keyed by their plain name, or by the bracketed name when the name holds a
        ' space.
        Dim table As ITableBase = Provider().Tables.Item("Customers")
        Assert.Equal({"Country", "CustomerId", "Name"}, Keys(table.Fields))
        ' Permission keys are object:permission:grantee; a group's grant on the table sits
        ' alongside the users' grants.
        Assert.Equal({"Customers:insert:sales", "Customers:select:alice", "Customers:select:sales"}, Keys(table.Permissions))
        Dim fields As String = String.Join("," & Lf, table.Fields.Values.Cast(Of IFieldBase)().Select(Function(f) f.DDL))
        Dim grants As String = String.Concat(table.Permissions.Values.Cast(Of IPermissionBase)().Select(Function(p) p.DDL & Lf))
        ' Table DDL is CREATE TABLE and the name, the field DDLs joined by comma and line feed
        ' inside parentheses, go, and then each grant's DDL with a line feed, in the collections'
        ' own order.
        Assert.Equal("CREATE TABLE Customers" & Lf & "(" & fields & Lf & ")" & Lf & "go" & Lf & grants, table.DDL)
        ' Each grant ends in go, so every grant is its own batch.
        Assert.Contains("GRANT insert ON Customers TO sales" & Lf & "go" & Lf, table.DDL)
    End Sub

    <Fact>
    Public Sub ViewsHoldTheirFieldsPermissionsAndText()
        Dim view As IViewBase = Provider().Views.Item("CustomerOrders")
        Assert.Equal({"Name", "Price"}, Keys(view.Fields))
        Assert.Equal({"CustomerOrders:select:bob"}, Keys(view.Permissions))
        ' View DDL is the stored view text as written, bracketed table name included, with a line
        ' feed and go appended.
        Assert.Equal("CREATE VIEW CustomerOrders AS SELECT c.Name, d.Price FROM Customers c, [Order Details] d WHERE c.CustomerId = d.CustomerId" & Lf & "go" & Lf, view.DDL)
        ' An encrypted view's text is NULL.
        Assert.Equal(Lf & "go" & Lf, Provider().Views.Item("ProductList").DDL)
    End Sub

    <Fact>
    Public Sub StoredProceduresHoldTheirPermissionsAndTheWholeTextInOrder()
        Dim procs As IStoredProcedureCollection = Provider().StoredProcedures
        Assert.Equal({"AddOrder", "GetCustomer", "GetProducts"}, Keys(procs))
        ' GetProducts yields no text, so its DDL is only the closing go.
        Assert.Equal(Lf & "go" & Lf, procs.Item("GetProducts").DDL)
        Assert.Equal({"GetCustomer:execute:alice", "GetCustomer:execute:sales"}, Keys(procs.Item("GetCustomer").Permissions))
        ' The whole procedure text comes back in order, with its line break kept.
        Assert.Equal("CREATE PROCEDURE AddOrder @OrderId int, @CustomerId int, @Price decimal(10,2) AS" & Lf &
                     "INSERT INTO [Order Details] (OrderId, CustomerId, Price) VALUES (@OrderId, @CustomerId, @Price)" & Lf & "go" & Lf, procs.Item("AddOrder").DDL)
    End Sub

    <Fact>
    Public Sub TriggersHoldTheirText()
        Dim triggers As ITriggerCollection = Provider().Triggers
        Assert.Equal({"Customers_Insert"}, Keys(triggers))
        ' A trigger's DDL ends in go with no trailing line feed, unlike table, view and user DDL.
        Assert.Equal("CREATE TRIGGER Customers_Insert ON Customers FOR INSERT AS UPDATE Customers SET Country = 'GB' WHERE Country IS NULL" & Lf & "go", triggers.Item("Customers_Insert").DDL)
    End Sub

    <Fact>
    Public Sub UsersHoldTheirPermissionsAndAddUserEndingInALine()
        Dim users As IUserCollection = Provider().Users
        ' carol is a member of the group sales; a statement permission is on no object.
        Assert.Equal({"alice", "bob", "carol"}, Keys(users))
        ' A statement permission's key has an empty object part, hence the leading colon.
        Assert.Equal({":create table:alice", "Customers:select:alice", "GetCustomer:execute:alice"}, Keys(users.Item("alice").Permissions))
        ' A single grant's DDL has no trailing line feed; the table DDL adds one when it joins
        ' them.
        Assert.Equal("GRANT execute ON GetCustomer TO alice" & Lf & "go", users.Item("alice").Permissions.Item("GetCustomer:execute:alice").DDL)
        ' Users are added with sp_adduser and the quoted name, then go and a line feed.
        Assert.Equal("sp_adduser 'alice'" & Lf & "go" & Lf, users.Item("alice").DDL)
    End Sub

    <Fact>
    Public Sub GroupsHoldTheirMembersPermissionsAndAddGroupEndingInALine()
        Dim groups As IUserGroupCollection = Provider().UserGroups
        Assert.Equal({"sales"}, Keys(groups))
        Dim group As IUserGroupBase = groups.Item("sales")
        ' Members holds the group's users, keyed by user name.
        Assert.Equal({"carol"}, Keys(group.Members))
        Assert.Equal({":create view:sales", "Customers:insert:sales", "Customers:select:sales", "GetCustomer:execute:sales", "[Order Details]:update:sales"}, Keys(group.Permissions))
        ' Groups are added with sp_addgroup, quoted like users.
        Assert.Equal("sp_addgroup 'sales'" & Lf & "go" & Lf, group.DDL)
    End Sub

    <Fact>
    Public Sub IndexesHoldTheirKeyFieldsAndCreateIndex()
        ' Statistics and the rows of heaps and of text data are not indexes.
        Dim indexes As IIndexCollection = Provider().Indexes
        ' Index keys are index names.
        Assert.Equal({"IX_OrderCustomer", "PK_Customers"}, Keys(indexes))
        Dim index As IIndexBase = indexes.Item("IX_OrderCustomer")
        ' Key fields are keyed by field name; the DDL lists them in the collection's own order, so
        ' the test builds that list from Values.
        Assert.Equal({"CustomerId", "OrderId"}, Keys(index.Fields))
        Dim names As String = String.Join(",", index.Fields.Values.Cast(Of IFieldBase)().Select(Function(f) f.Name))
        ' Index DDL ends with go and no trailing line feed.
        Assert.Equal("CREATE NONCLUSTERED INDEX IX_OrderCustomer ON [Order Details](" & names & ")" & Lf & "go", index.DDL)
        Assert.Equal({"CustomerId"}, Keys(indexes.Item("PK_Customers").Fields))
    End Sub

    <Fact>
    Public Sub FieldsTakeTheSizeFormOfTheirTypeAndSayWhetherTheyTakeNull()
        Dim fields As IFieldCollection = Provider().Tables.Item("[Order Details]").Fields
        ' decimal shows precision and scale as (10,2); varchar and char show their length, and int
        ' shows no size.
        Assert.Equal("OrderId int NOT NULL ", fields.Item("OrderId").DDL)
        Assert.Equal("Price decimal(10,2) NOT NULL ", fields.Item("Price").DDL)
        Assert.Equal("Note varchar(100) NULL ", fields.Item("Note").DDL)
        Assert.Equal("Country char(2) NULL ", Provider().Tables.Item("Customers").Fields.Item("Country").DDL)
        ' An nvarchar's length is in bytes; float takes its precision alone; sysname is a type of
        ' its own, though its xtype is nvarchar's.
        fields = Provider().Tables.Item("Products").Fields
        ' The stored length of nvarchar(50) is 100 bytes, so it is halved to show 50 characters.
        Assert.Equal("Name nvarchar(50) NOT NULL ", fields.Item("Name").DDL)
        ' float shows only its precision, 53, with no scale.
        Assert.Equal("Weight float(53) NULL ", fields.Item("Weight").DDL)
        ' sysname is named as itself, with no size.
        Assert.Equal("Buyer sysname NULL ", fields.Item("Buyer").DDL)
    End Sub

    <Fact>
    Public Sub ANameWithASpaceIsBracketedAndFoundByThatName()
        Dim table As ITableBase = Provider().Tables.Item("[Order Details]")
        ' The bracketed key finds the table; its field keys are plain, and its permission keys
        ' carry the bracketed table name.
        Assert.Equal({"CustomerId", "Note", "OrderId", "Price"}, Keys(table.Fields))
        Assert.Equal({"[Order Details]:select:bob", "[Order Details]:update:sales"}, Keys(table.Permissions))
        Assert.StartsWith("CREATE TABLE [Order Details]" & Lf & "(", table.DDL)
        table.DataExtract(Nothing)
    End Sub

End Class
