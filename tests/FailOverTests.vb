Imports System.Net
Imports System.Net.Sockets
Imports soldaro.services

Public Class FailOverTests
    ''' <summary>A server of the protector, tested by a TCP connect to its port on 127.0.0.1.</summary>
    Private Shared Function Server(ByVal address As String, ByVal port As Integer, Optional ByVal alternative As Boolean = False) As FailProtector.Server
        Dim sv As New FailProtector.Server With {.IP = address, .Title = address, .IsAlternative = alternative}
        sv.Tests.Add(New FailProtector.Server.ServerTest With {.IP = "127.0.0.1", .Port = port, .Type = FailProtector.Server.ServerTest.TestType.tcpconnection})
        Return sv
    End Function

    Private Shared Function Listen(ByVal port As Integer) As TcpListener
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Return l
    End Function

    ''' <summary>
    ''' Sets only the scope and the current server name, and the protector's choice is read back
    ''' from that server name.
    ''' </summary>
    Private Shared Function SessionOn(ByVal scope As String, ByVal server As String) As Session
        Return New Session(scope) With {.CurrentLogin = New login.classLoginData With {.Server = server}}
    End Function

    <Fact>
    Public Sub SessionsOfTheScopeMoveToTheServerThatAnswers()
        Using a As New SqlStandIn, b As New SqlStandIn
            Dim fp As New FailProtector("failover")
            fp.Servers.AddRange({Server(a.Address, a.Server.Port), Server(b.Address, b.Server.Port)})
            Dim s = a.NewSession(scope:="failover"), s2 = a.NewSession(scope:="failover"), other = a.NewSession(scope:="elsewhere")
            ' B's row is changed first, so that reading Чай на B proves the query was answered by
            ' B.
            b.NewSession().Execute("update goods set name = 'Чай на B' where id = 1")
            Dim addressA = a.Address
            ' Freezing A makes the query on s hang until it times out, which is the failure the
            ' protector reacts to.
            a.Server.Freeze()
            Dim names As New List(Of String)
            s.ExecuteReader("select name from goods where id = 1", Sub(e)
                                                                       While e.Read
                                                                           names.Add(e("name"))
                                                                       End While
                                                                   End Sub, 2)
            Assert.Equal({"Чай на B"}, names)
            Assert.Equal(1, s.Execute("update goods set price = 7 where id = 2"))
            Assert.Equal(7.0, b.NewSession().ExecuteScalar("select price from goods where id = 2"))
            ' s2 has moved as well without running a query, because it shares the failover scope,
            ' while other, in another scope, stays on A.
            Assert.Equal({b.Address, b.Address, addressA}, {s.CurrentLogin.Server, s2.CurrentLogin.Server, other.CurrentLogin.Server})
        End Using
    End Sub

    <Fact>
    Public Sub WithoutAProtectorTheFailedQueryGivesUp()
        Using a As New SqlStandIn
            Dim s = a.NewSession(scope:="unprotected")
            Dim addressA = a.Address
            a.Server.Freeze()
            Dim ok = True
            s.ExecuteReader("select name from goods", Sub(e) ok = e.IsOk, 2)
            Assert.False(ok)
            ' With no protector for its scope, the timeout is reported as it is and the session
            ' keeps its server.
            Assert.Equal(-2, DirectCast(s.LastException, SqlClient.SqlException).Number)
            Assert.Equal(addressA, s.CurrentLogin.Server)
        End Using
    End Sub

    <Fact>
    Public Sub AlternativeServerOnlyWhenNoMainServerAnswers()
        Dim portB = FreePort(), portC = FreePort()
        Dim main = Listen(portB), alternative = Listen(portC)
        Dim fp As New FailProtector("rules")
        ' Nothing listens on A's port. C is listed before B, yet B is chosen first, so main
        ' servers are tried before the alternative.
        fp.Servers.AddRange({Server("A", FreePort()), Server("C", portC, True), Server("B", portB)})
        Dim s = SessionOn("rules", "A"), other = SessionOn("rules-other", "A")
        Assert.True(PubliFailProtectorEvents.OnSessionServerRequest(s))
        Assert.Equal("B", s.CurrentLogin.Server)
        main.Stop()
        Assert.True(PubliFailProtectorEvents.OnSessionServerRequest(s))
        Assert.Equal("C", s.CurrentLogin.Server)
        ' While no main server answers, the alternative one in use is tested again and kept.
        Dim failed = Sub(x As Session, attempt As Integer) main = Listen(portB)
        AddHandler PubliFailProtectorEvents.SessionTotalConnectionFail, failed
        Assert.True(PubliFailProtectorEvents.OnSessionServerRequest(s))
        RemoveHandler PubliFailProtectorEvents.SessionTotalConnectionFail, failed
        Assert.Equal("C", s.CurrentLogin.Server)
        ' Stops the listener the fail handler may have opened, freeing the port for the listener
        ' made just below.
        main.Stop()
        ' An alternative server is left for a main one as soon as one answers again and its 30-second mark is over.
        main = Listen(portB)
        ' Index 2 is B in the list built above.
        fp.Servers(2).UnDie()
        Assert.True(PubliFailProtectorEvents.OnSessionServerRequest(s))
        Assert.Equal("B", s.CurrentLogin.Server)
        Assert.Equal("A", other.CurrentLogin.Server)
        main.Stop()
        alternative.Stop()
    End Sub

    <Fact>
    Public Sub StatusWindowStaysWhileNoServerAnswers()
        Dim portB = FreePort()
        Dim b As TcpListener = Nothing
        Dim fp As New FailProtector("nothing")
        fp.Servers.AddRange({Server("A", FreePort()), Server("B", portB)})
        Dim attempts As New List(Of Integer), completed = 0, shown = False
        ' Records each round. On the second round it checks that the status window is visible,
        ' then starts B so the request can finish.
        Dim failed = Sub(s As Session, attempt As Integer)
                         attempts.Add(attempt)
                         If attempt < 2 Then Exit Sub
                         shown = Application.OpenForms.OfType(Of frmFailSafeStatus).Any(Function(f) f.Visible)
                         b = Listen(portB)
                     End Sub
        Dim done = Sub(s As Session) completed += 1
        AddHandler PubliFailProtectorEvents.SessionTotalConnectionFail, failed
        AddHandler PubliFailProtectorEvents.SessionTotalConnectionFailCompleted, done
        Try
            Assert.True(PubliFailProtectorEvents.OnSessionServerRequest(SessionOn("nothing", "A")))
        Finally
            ' The events are reached through the type name and so are shared by every test. The
            ' handlers are removed even when the assert fails.
            RemoveHandler PubliFailProtectorEvents.SessionTotalConnectionFail, failed
            RemoveHandler PubliFailProtectorEvents.SessionTotalConnectionFailCompleted, done
            If b IsNot Nothing Then b.Stop()
        End Try
        Assert.Equal({1, 2}, attempts)
        Assert.True(shown)
        Assert.Equal(1, completed)
        ' The status window must be gone once a server has answered.
        Assert.Empty(Application.OpenForms.OfType(Of frmFailSafeStatus))
    End Sub

    <Fact>
    Public Sub CheckInternetPingsTheConfiguredAddress()
        ' A ping to the loopback address is answered by the local host, so the check succeeds
        ' without any outside network.
        LibrarySettings.SetValue("CheckInternetAddress", "127.0.0.1")
        Assert.True(FailProtector.CheckInternet())
    End Sub
End Class
