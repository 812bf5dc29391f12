Imports soldaro.services
Imports soldaro.services.login

Public Class LoginTests
    Implements IClassFixture(Of SqlStandIn)
    Private ReadOnly c_sql As SqlStandIn

    Public Sub New(ByVal sql As SqlStandIn)
        c_sql = sql
        ' Each test gets its own, empty profile store; Mono's certificate stores live there too.
        Dim home = Path.Combine(Path.GetTempPath(), "profiles-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(home)
        Mono.Unix.UnixFileSystemInfo.GetFileSystemEntry(Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".config", ".mono")).CreateSymbolicLink(Path.Combine(home, ".mono"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
    End Sub

    Private Sub FillServer(ByVal f As frmAddServer, ByVal name As String, ByVal password As String, ByVal save As Boolean)
        UiDriver.Type(f, "txtName", name)
        UiDriver.Type(f, "cmbServers", c_sql.Address)
        UiDriver.Type(f, "txtUser", SqlStandIn.Login)
        UiDriver.Type(f, "txtPass", password)
        UiDriver.Find(Of CheckBox)(f, "chkSavePass").Checked = save
    End Sub

    <Fact>
    Public Sub AddProfileThenSignIn()
        Dim s As New Session("primary")
        Dim dbs As New List(Of String)
        Dim ui = New UiDriver().
            When(Of frmLogin)(Sub(f)
                                  Assert.Equal(0, UiDriver.Find(Of ListBox)(f, "lstProfiles").Items.Count)
                                  UiDriver.Click(f, "btnAdd")
                              End Sub).
            When(Of frmAddServer)(Sub(f)
                                      UiDriver.Click(f, "btnAdd")
                                  End Sub).Message().
            When(Of frmAddServer)(Sub(f)
                                      FillServer(f, "Склад", SqlStandIn.Password, True)
                                      Dim cmb = UiDriver.Find(Of ComboBox)(f, "cmbDatabases")
                                      cmb.DroppedDown = True
                                      dbs.AddRange(cmb.Items.Cast(Of Object).Select(Function(x) x.ToString))
                                      cmb.DroppedDown = False
                                      cmb.Text = "shop"
                                      UiDriver.Click(f, "btnAdd")
                                  End Sub).
            When(Of frmLogin)(Sub(f)
                                  Assert.Equal("Склад", UiDriver.Find(Of ListBox)(f, "lstProfiles").Items(0).ToString)
                                  Assert.Equal(SqlStandIn.Password, UiDriver.Find(Of TextBox)(f, "txtPassword").Text)
                                  UiDriver.Click(f, "btnLogin")
                              End Sub, Function(f) UiDriver.Find(Of ListBox)(f, "lstProfiles").Items.Count = 1)
        Assert.True(s.Login(), String.Join(vbLf, ui.Errors))
        Assert.True(ui.Done)
        Assert.Contains("Укажите наименование подключения", ui.Messages(0))
        Assert.Equal({"master", "shop"}, dbs)
        Assert.Equal("shop", s.CurrentLogin.Database)
        Assert.Equal(ConnectionState.Open, s.Connection.State)
        Dim stored = New classLoginStore().Single
        Assert.Equal("Склад", stored.Name)
        Assert.NotEqual(Guid.Empty, stored.Key)
        s.Close()
    End Sub

    Private Shared Sub Store(ByVal ParamArray profiles() As classLoginData)
        Dim st As New classLoginStore
        st.AddRange(profiles)
        st.Save()
    End Sub

    <Fact>
    Public Sub EditKeepsKeyAndUnsavedPassword()
        Dim key = Guid.NewGuid
        Store(New classLoginData With {.Key = key, .Name = "Старое", .Server = c_sql.Address, .Login = "sa", .Password = "old", .Database = "shop"})
        Dim s As New Session("primary")
        Dim dialog As Form = Nothing
        Dim ui = New UiDriver().
            When(Of frmLogin)(Sub(f) UiDriver.Click(f, "btnEdit")).
            When(Of frmAddServer)(Sub(f)
                                      Assert.True(UiDriver.Find(Of CheckBox)(f, "chkSavePass").Checked)
                                      FillServer(f, "Новое", "typed", False)
                                      UiDriver.Type(f, "cmbDatabases", "master")
                                      UiDriver.Click(f, "btnAdd")
                                  End Sub).
            When(Of frmLogin)(Sub(f)
                                  ' The wrong stored password fails and the dialog stays.
                                  UiDriver.Click(f, "btnLogin")
                              End Sub, Function(f) UiDriver.Find(Of ListBox)(f, "lstProfiles").Items(0).ToString = "Новое").Message().
            When(Of frmLogin)(Sub(f)
                                  dialog = f
                                  UiDriver.Click(f, "btnCancel")
                              End Sub)
        Assert.False(s.Login())
        Assert.True(ui.Done)
        Assert.Contains("Login failed", ui.Messages(0))
        ' Disposed once closed, so the message box it owned leaves no layout to Mono's finalizer.
        Assert.True(dialog.IsDisposed)
        Dim stored = New classLoginStore().Single
        Assert.Equal(key, stored.Key)
        Assert.Equal("Новое", stored.Name)
        Assert.Equal("master", stored.Database)
        Assert.Equal("old", stored.Password)
    End Sub

    <Fact>
    Public Sub ReadOnlyStoreOffersNoEditAndSwitchingUserIsReported()
        Store(New classLoginData With {.Key = Guid.NewGuid, .Name = "Только чтение", .Server = c_sql.Address, .Login = "sa", .Password = SqlStandIn.Password, .Database = "shop"})
        File.SetAttributes(classLoginStore.FileName, FileAttributes.ReadOnly)
        Assert.True(New classLoginStore().ReadOnly)
        Dim s As New Session("primary")
        Dim switches = 0
        AddHandler s.UserSwitch, Sub() switches += 1
        s.Login(c_sql.Address, "other", "x", "shop")
        Dim ui = New UiDriver().
            When(Of frmLogin)(Sub(f)
                                  Assert.False(UiDriver.Find(Of Button)(f, "btnAdd").Enabled)
                                  Assert.False(UiDriver.Find(Of Button)(f, "btnEdit").Enabled)
                                  UiDriver.Click(f, "btnLogin")
                              End Sub)
        Assert.True(s.Login())
        Assert.True(switches > 0)
        s.Close()
    End Sub

    <Fact>
    Public Sub ProfileTileShowsAndExpands()
        Dim tile As New RemoteLoginControl
        Dim host As New Form
        host.Controls.Add(tile)
        host.Show()
        tile.LoginData = New classLoginData With {.Name = "Склад", .Server = "localhost,14330"}
        Assert.Equal(28, tile.Height)
        Assert.Equal("сервер: localhost,14330", UiDriver.Find(Of Label)(tile, "lblServer").Text)
        Dim expander = UiDriver.Find(Of PictureBox)(tile, "picExpander")
        Dim click = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        click.Invoke(expander, {EventArgs.Empty})
        Dim until = Now.AddSeconds(5)
        While tile.Height < 78 AndAlso Now < until
            Application.DoEvents()
        End While
        Assert.True(tile.Height >= 78)
        click.Invoke(expander, {EventArgs.Empty})
        until = Now.AddSeconds(5)
        While tile.Height > 28 AndAlso Now < until
            Application.DoEvents()
        End While
        Assert.True(tile.Height <= 28)
        host.Close()
    End Sub
End Class
