Imports soldaro.services

Public Class SessionTests
    Implements IClassFixture(Of SqlStandIn)
    Private ReadOnly c_sql As SqlStandIn

    Public Sub New(ByVal sql As SqlStandIn)
        c_sql = sql
    End Sub

    <Fact>
    Public Sub LoginQueryAndClose()
        Dim s = c_sql.NewSession()
        Assert.True(s.CheckConnection())
        Assert.Equal(1, s.Execute("update goods set price = price + 1 where id = 1"))
        Assert.Equal("Чай", s.ExecuteScalar("select name from goods where id = 1"))
        Dim names As New List(Of String)
        s.ExecuteReader("select name, price from goods order by id", Sub(e)
                                                                          Assert.True(e.IsOk)
                                                                          While e.Read
                                                                              names.Add(e("name") & "=" & e("price"))
                                                                          End While
                                                                      End Sub)
        Assert.Equal({"Чай=121,5", "Кофе=300"}, names)
        s.Close()
    End Sub
End Class
