Imports SQLServerDataSchema

Public Class NamingTests

    <Fact>
    Public Sub ValidNameBracketsOnlyASpaceAfterTheFirstCharacter()
        ' Example: "Order Details" has its space at index 5 and is bracketed, while " Orders" has
        ' it at index 0 and stays as it is; a name already in brackets is returned unchanged.
        Assert.Equal("[Order Details]", SQLServerDatasource.ValidName("Order Details"))
        Assert.Equal(" Orders", SQLServerDatasource.ValidName(" Orders"))
        Assert.Equal("Orders", SQLServerDatasource.ValidName("Orders"))
        Assert.Equal("[Order Details]", SQLServerDatasource.ValidName("[Order Details]"))
    End Sub

    <Fact>
    Public Sub DBNameDropsBracketsOnlyWhenBothKindsAreThere()
        ' DBName strips brackets only when both [ and ] occur; a single one is kept.
        Assert.Equal("Order Details", SQLServerDatasource.DBName("[Order Details]"))
        Assert.Equal("a[b", SQLServerDatasource.DBName("a[b"))
        Assert.Equal("a]b", SQLServerDatasource.DBName("a]b"))
    End Sub

End Class
