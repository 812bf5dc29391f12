Imports soldaro.services

Public Class TaskTests
    Implements IClassFixture(Of SqlStandIn)
    Private ReadOnly c_sql As SqlStandIn
    ''' <summary>
    ''' The name holds a space and Cyrillic letters, so the stored file name must survive both.
    ''' </summary>
    Private ReadOnly c_file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & " акт.txt")

    Public Sub New(ByVal sql As SqlStandIn)
        c_sql = sql
        ' Tasks 1 and 2 are seeded here. The test that selects the second grid row expects its
        ' file stored under tskID 2.
        sql.Server.CreateDatabase("tasks", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tasks.sql")) &
                                  "insert into tasks values (1, 'Сверить остатки', 'Иванов', 'Петров'); insert into tasks values (2, 'Прайс-лист', 'Сидорова', 'Иванов');")
        ' These settings point the form at this server.
        LibrarySettings.SetValue("TasksServer", sql.Address)
        LibrarySettings.SetValue("TasksUserName", SqlStandIn.Login)
        LibrarySettings.SetValue("TasksPassword", SqlStandIn.Password)
        ' The bytes include 0 and 255, so the binary content must round-trip unchanged.
        File.WriteAllBytes(c_file, {1, 2, 0, 255})
    End Sub

    ''' <summary>
    ''' This is the readiness check: a step acts only once the grid has loaded both tasks.
    ''' </summary>
    Private Shared Function Listed(ByVal f As frmTaskAddReply) As Boolean
        Return UiDriver.Find(Of Xceed.Grid.GridControl)(f, "grdTasks").DataRows.Count = 2
    End Function

    Private Function Stored() As List(Of String)
        Dim s = c_sql.NewSession("tasks")
        Dim found As New List(Of String)
        s.ExecuteReader("select tskID, fileName, content from taskFiles where fileName = '" & Path.GetFileName(c_file) & "'",
                        Sub(e)
                            While e.Read
                                ' Each hit is rendered as id and bytes, e.g. "2:1,2,0,255".
                                found.Add(e("tskID") & ":" & String.Join(",", DirectCast(e("content"), Byte())))
                            End While
                        End Sub)
        s.Close()
        Return found
    End Function

    <Fact>
    Public Sub OkStoresTheFileForTheSelectedTask()
        Dim subjects As New List(Of String)
        Dim ui = New UiDriver().When(Of frmTaskAddReply)(
            Sub(f)
                Dim grid = UiDriver.Find(Of Xceed.Grid.GridControl)(f, "grdTasks")
                subjects.AddRange(grid.DataRows.Cast(Of Xceed.Grid.DataRow).Select(Function(r) CStr(r.Cells("tskSubject").Value)))
                ' DataRows(1) is the second row, task 2.
                grid.Select(grid.DataRows(1), False)
                UiDriver.Click(f, "btnOK")
            End Sub, AddressOf Listed)
        Assert.True(New frmTaskAddReply().SendToTask(c_file))
        Assert.Equal({"Сверить остатки", "Прайс-лист"}, subjects)
        Assert.Equal({"2:1,2,0,255"}, Stored())
    End Sub

    <Fact>
    Public Sub OkWithoutATaskWarnsAndCancelStoresNothing()
        ' OK with no task selected raises a message. The form stays open, so the next step presses
        ' Cancel.
        Dim ui = New UiDriver().When(Of frmTaskAddReply)(Sub(f) UiDriver.Click(f, "btnOK"), AddressOf Listed).Message().
            When(Of frmTaskAddReply)(Sub(f) UiDriver.Click(f, "btnCancel"))
        Assert.False(New frmTaskAddReply().SendToTask(c_file))
        Assert.Equal({"Выберите задачу"}, ui.Messages)
        Assert.Empty(Stored())
    End Sub

    <Fact>
    Public Sub FailedSignInShowsTheErrorAndTheFormCloses()
        ' The form shows the login error before it appears, so the Message step comes first. The
        ' constructor restores the password for each test.
        LibrarySettings.SetValue("TasksPassword", "wrong")
        Dim ui = New UiDriver().Message().When(Of frmTaskAddReply)(Sub(f) UiDriver.Click(f, "btnCancel"))
        Assert.False(New frmTaskAddReply().SendToTask(c_file))
        ' Single requires exactly one message.
        Assert.Contains("Login failed", ui.Messages.Single)
    End Sub
End Class
