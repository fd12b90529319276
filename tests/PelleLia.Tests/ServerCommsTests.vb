<Collection("StandIns")>
Public Class ServerCommsTests
    <Fact>
    Public Sub KnownAccountGetsItsIdAndProducts()
        Dim accId As Integer = Server_Comms.GetIdForAccount("acme-ltd")
        Dim products As List(Of Product) = Server_Comms.GetProductsForAccount(accId)

        Assert.True(accId > 0)
        Assert.Equal({"Excel Addin", "Word Addin"}, products.Where(Function(p) p.IsEvrinixProduct).Select(Function(p) p.Name))
        Assert.Equal({"Acme Report Pack"}, products.Where(Function(p) Not p.IsEvrinixProduct).Select(Function(p) p.Name))
    End Sub

    <Fact>
    Public Sub UnknownAccountGetsMinusOne()
        ' An unlisted account gets a 404, so GetFromServer returns Nothing and the id becomes -1.
        Assert.Equal(-1, Server_Comms.GetIdForAccount("nobody"))
    End Sub

    <Fact>
    Public Sub AccountWithoutProductsGetsAnEmptyList()
        Dim accId As Integer = Server_Comms.GetIdForAccount("new-customer")

        Assert.True(accId > 0)
        ' An empty or absent products file both give an empty list.
        Assert.Empty(Server_Comms.GetProductsForAccount(accId))
    End Sub
End Class
