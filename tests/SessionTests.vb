Imports soldaro.services

Public Class SessionTests
    Implements IClassFixture(Of SqlStandIn)
    Private ReadOnly c_sql As SqlStandIn

    Public Sub New(ByVal sql As SqlStandIn)
        c_sql = sql
    End Sub

    <Fact>
    Public Sub LoginQueryAndClose()
        ' NewSession asserts that the login to "shop" succeeded, so every later line here runs on
        ' an open session.
        Dim s = c_sql.NewSession()
        Assert.True(s.CheckConnection())
        Assert.Equal(1, s.Execute("update goods set price = price + 1 where id = 1"))
        Assert.Equal("Чай", s.ExecuteScalar("select name from goods where id = 1"))
        Dim names As New List(Of String)
        ' The reader is handed to a callback rather than returned. Inside the callback, e exposes
        ' IsOk, Read and a by-name indexer over the current row.
        s.ExecuteReader("select name, price from goods where id <= 2 order by id",
                        Sub(e)
                            Assert.True(e.IsOk)
                            While e.Read
                                ' The & operator turns the Double price into text with the current
                                ' culture. The expected "121,5" therefore assumes a comma decimal
                                ' separator.
                                names.Add(e("name") & "=" & e("price"))
                            End While
                        End Sub)
        Assert.Equal({"Чай=121,5", "Кофе=300"}, names)
        s.Execute("update goods set price = price - 1 where id = 1")
        s.Close()
    End Sub

    <Fact>
    Public Sub WrongPasswordOrDatabaseFails()
        ' The session is built directly rather than through NewSession, because that helper
        ' asserts a successful login.
        Dim s As New Session("primary")
        Assert.False(s.Login(c_sql.Address, SqlStandIn.Login, "wrong", "shop"))
        ' A failed login does not throw. Login returns False and keeps the SqlException, number
        ' 18456, SQL Server's login-failed error, in LastException.
        Assert.Equal(18456, DirectCast(s.LastException, SqlClient.SqlException).Number)
        Assert.False(s.Login(c_sql.Address, SqlStandIn.Login, SqlStandIn.Password, "nosuchdb"))
        ' 4060 is SQL Server's error for a database that cannot be opened for the login.
        Assert.Equal(4060, DirectCast(s.LastException, SqlClient.SqlException).Number)
        s.Close()
        ' Before any login a report gets the message alone.
        Dim ui = New UiDriver().Message()
        ' The Call keyword lets a method be invoked on a freshly created instance as a statement.
        ' The message box this raises is caught by the Message step set up just above.
        Call New Session().AuthorizeReport(New Reporting.frmReport.ReportSettings)
        Assert.Equal({"Нет данных для авторизации"}, ui.Messages)
    End Sub

    <Fact>
    Public Sub ConnectionOnlySessionThatCannotReconnectFreesTheLock()
        Dim s As New Session
        ' The connection string has only a data source, so the session has no stored credentials
        ' to open or reopen with.
        s.Login(New SqlClient.SqlConnection("Data Source=" & c_sql.Address))
        Assert.ThrowsAny(Of Exception)(Function() s.Execute("select 1"))
        ' After the throw, a query from another thread must fail quickly, surfacing as an
        ' AggregateException from Wait. If the first failure had kept the session's lock, Wait
        ' would just return False after 10 seconds and this assertion would fail.
        Dim other = Threading.Tasks.Task.Run(Function() s.Execute("select 1"))
        Assert.Throws(Of AggregateException)(Sub() other.Wait(10000))
    End Sub

    <Fact>
    Public Sub FailedQueriesReportAndLeaveTheSessionUsable()
        Dim s = c_sql.NewSession()
        ' Execute reports failure as -1 and keeps the exception, number 208, SQL Server's
        ' invalid-object-name error.
        Assert.Equal(-1, s.Execute("update nosuchtable set a = 1"))
        Assert.Equal(208, DirectCast(s.LastException, SqlClient.SqlException).Number)
        Assert.Null(s.ExecuteScalar("select nosuchcolumn from goods"))
        Dim called = False
        ' The callback still runs on a failed query, with IsOk False. Read gives False and the
        ' indexer gives Nothing, so callers need no separate error path.
        s.ExecuteReader("select * from nosuchtable", Sub(e)
                                                         called = True
                                                         Assert.False(e.IsOk)
                                                         Assert.False(e.Read)
                                                         Assert.Null(e("name"))
                                                     End Sub)
        Assert.True(called)
        ' The lock is free again: another thread can query.
        Dim other = Threading.Tasks.Task.Run(Function() s.Execute("update goods set name = name where id = 2"))
        Assert.True(other.Wait(10000))
        Assert.Equal(1, other.Result)
        s.Close()
    End Sub

    <Fact>
    Public Sub CollectionCommitsAllOrNothing()
        Dim s = c_sql.NewSession()
        Dim ok As New Specialized.StringCollection From {"insert into goods values (10, 'Сахар', 50)", "insert into goods values (11, 'Соль', 20)"}
        Assert.True(s.ExecuteCollection(ok))
        Dim bad As New Specialized.StringCollection From {"insert into goods values (12, 'Перец', 70)", "insert into goods values (10, 'Дубль', 1)"}
        Assert.False(s.ExecuteCollection(bad))
        ' 50000 is the number SQL Server gives errors raised with a message text rather than a
        ' catalogue number.
        Assert.Equal(50000, DirectCast(s.LastException, SqlClient.SqlException).Number)
        Assert.Equal(0, CInt(s.ExecuteScalar("select count(*) from goods where id = 12")))
        Assert.Equal(2, CInt(s.ExecuteScalar("select count(*) from goods where id in (10, 11)")))
        ' An empty collection returns False rather than True.
        Assert.False(s.ExecuteCollection(New Specialized.StringCollection))
        ' This removes ids 10 and 11 so the shared table is back to its two seeded rows.
        s.Execute("delete from goods where id >= 10")
        s.Close()
    End Sub

    <Fact>
    Public Sub ObsoleteReaderHoldsTheSessionUntilClosed()
        Dim s = c_sql.NewSession()
#Disable Warning BC40000
        Dim r = s.ExecuteReader("select id from goods order by id")
#Enable Warning BC40000
        Assert.True(r.Read)
        Assert.Equal(1, CInt(r("id")))
        Dim other = Threading.Tasks.Task.Run(Function() s.Execute("update goods set price = price where id = 1"))
        Dim scalar = Threading.Tasks.Task.Run(Function() s.ExecuteScalar("select count(*) from goods"))
        ' While r is open both tasks must still be blocked. OrElse fails the test if the update
        ' finished within 500 ms, or if the scalar query finished at all.
        Assert.False(other.Wait(500) OrElse scalar.Wait(0))
        r.Close()
        ' Result waits for the scalar task, which can only run once Close has released the
        ' session. The count is 2 because other tests delete the rows they add.
        Assert.Equal(2, CInt(scalar.Result))
        Assert.True(r.IsClosed)
        Assert.True(other.Wait(10000))
        s.Close()
    End Sub

    <Fact>
    Public Sub CloneOpensALinkedSessionThatCloseCloses()
        Dim s = c_sql.NewSession()
        s.ApplicationEx = "tests"
        ' The clone opens the same server with the same login but on the database given. It also
        ' carries over ApplicationEx.
        Dim c = s.Clone("master")
        Assert.Equal("master", c.CurrentLogin.Database)
        Assert.Equal("tests", c.ApplicationEx)
        Assert.Equal(1, CInt(c.ExecuteScalar("select count(*) from sys.databases where name = 'shop'")))
        ' Closing the parent also closes the clone, leaving its CurrentLogin Nothing.
        s.Close()
        Assert.Null(c.CurrentLogin)
        ' Assert.Throws needs exactly System.Exception, so a never-logged-in session must fail
        ' with that base type.
        Assert.Throws(Of Exception)(Function() New Session().Clone("", True))
    End Sub

    <Fact>
    Public Sub IdleTimeoutRaisesOnce()
        Dim s = c_sql.NewSession()
        Dim count = 0
        ' Interlocked keeps the increment atomic whichever thread raises the event.
        AddHandler s.SessionIDLE, Sub() Threading.Interlocked.Increment(count)
        s.TimeoutIDLE = 1
        Threading.Thread.Sleep(3500)
        ' With TimeoutIDLE at 1 and 3.5 seconds without queries, the event must be raised exactly
        ' once, not once per interval.
        Assert.Equal(1, count)
        s.TimeoutIDLE = 0
        s.Close()
    End Sub

    <Fact>
    Public Sub DroppedConnectionReconnects()
        Dim s = c_sql.NewSession()
        ' Closing the underlying connection behind the session's back must not break the next
        ' queries: both calls below reopen it.
        s.Connection.Close()
        Assert.Equal(2, CInt(s.ExecuteScalar("select count(*) from goods where id <= 2")))
        Assert.Equal(1, s.Execute("update goods set price = price where id = 1"))
        s.Connection.Close()
        ' Reading Connection after Close already gives an open connection, so the property
        ' restores it, not only the query methods.
        Assert.Equal(ConnectionState.Open, s.Connection.State)
        s.Close()
    End Sub

    <Fact>
    Public Sub DebugLogListsQueriesAndErrors()
        Dim s = c_sql.NewSession()
        s.IsDebug = True
        Using log As New frmSessionLog
            log.SetSession(s)
            s.ExecuteScalar("select count(*) from goods")
            s.Execute("update nosuchtable set a = 1")
            Dim items = UiDriver.Find(Of ListView)(log, "lstLog").Items
            ' There are three lines: the select, the failed update (navy), and its error (red),
            ' which carries the table name.
            Assert.Equal(3, items.Count)
            Assert.Equal("select count(*) from goods", items(0).SubItems(1).Text)
            Assert.Equal(Color.Navy, items(1).ForeColor)
            Assert.Equal(Color.Red, items(2).ForeColor)
            Assert.Contains("nosuchtable", items(2).SubItems(1).Text)
        End Using
        s.Close()
    End Sub

    ''' <summary>
    ''' As with /debug: the window belongs to the thread that made it, and a query on another thread
    ''' comes before the window shows; it reaches the list on the window's thread, after the
    ''' window's own lines.
    ''' </summary>
    <Fact>
    Public Sub DebugLogTakesQueryFromAnotherThreadBeforeShown()
        Dim s = c_sql.NewSession()
        s.IsDebug = True
        Dim texts As New List(Of String)
        Using log As New frmSessionLog
            log.SetSession(s)
            ' The query runs and finishes on a pool thread before the window has shown.
            Assert.True(Threading.Tasks.Task.Run(Sub() s.ExecuteScalar("select count(*) from goods")).Wait(10000))
            ' This line is added on the window's own thread, so it lands first. The query's line,
            ' queued for this thread, comes after it.
            log.AddNewItem("creation stack", frmSessionLog.MessageType.none)
            ' BeginInvoke queues the read-and-close behind the query's line, and only ShowDialog's
            ' message loop runs them. Close then ends ShowDialog.
            log.BeginInvoke(New Action(Sub()
                                           texts.AddRange(UiDriver.Find(Of ListView)(log, "lstLog").Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                                           log.Close()
                                       End Sub))
            log.ShowDialog()
        End Using
        Assert.Equal({"creation stack", "select count(*) from goods"}, texts)
        s.Close()
    End Sub
End Class
