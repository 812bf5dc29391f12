' Holds the record for one saved SQL Server connection and the dialog that creates or edits such
' records. A caller opens the dialog with AddConnection for a new record or EditConnection for an
' existing one; both keep the Session for later use. The server dropdown is filled by a network
' enumeration the first time it opens. The database dropdown is refilled on every opening by
' logging in with the typed credentials. On Add, the fields are checked, copied into the record
' (created and added to Session.LoginStore if needed), the store is saved, and the dialog closes
' with OK.
Imports Microsoft.SqlServer.Management.Smo

Namespace login
Public Class classLoginData
    Private c_Name As String = ""
    Private c_Server As String = ""
    Private c_Login As String = ""
    Private c_Password As String = ""
    Private c_Database As String = ""
    ''' <summary>
    ''' Identity of the record; btnAdd_Click gives a new record a fresh Guid before adding it to the
    ''' store.
    ''' </summary>
    Private c_Key As Guid
    ''' <summary>
    ''' Returning Name makes list controls that show items through ToString display the connection
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return c_Name
    End Function
    Public Property Key() As Guid
        Get
            Return c_Key
        End Get
        Set(ByVal Value As Guid)
            c_Key = Value
        End Set
    End Property
    ''' <summary>
    ''' Название подключения
    ''' </summary>
    Public Property Name() As String
        Get
            Return c_Name
        End Get
        Set(ByVal Value As String)
            c_Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Сервер
    ''' </summary>
    Public Property Server() As String
        Get
            Return c_Server
        End Get
        Set(ByVal Value As String)
            c_Server = Value
        End Set
    End Property
    ''' <summary>
    ''' Логин
    ''' </summary>
    Public Property Login() As String
        Get
            Return c_Login
        End Get
        Set(ByVal Value As String)
            c_Login = Value
        End Set
    End Property
    ''' <summary>
    ''' Пароль
    ''' </summary>
    Public Property Password() As String
        Get
            Return c_Password
        End Get
        Set(ByVal Value As String)
            c_Password = Value
        End Set
    End Property
    ''' <summary>
    ''' База данных
    ''' </summary>
    Public Property Database() As String
        Get
            Return c_Database
        End Get
        Set(ByVal Value As String)
            c_Database = Value
        End Set
    End Property
End Class
Public Class frmAddServer
    Private c_Session As Session
    ''' <summary>
    ''' Keeping lpLogin in c_login makes btnAdd_Click update this same object in place instead of
    ''' adding a new record.
    ''' </summary>
    Public Function EditConnection(ByVal Session As Session, ByVal lpLogin As classLoginData) As DialogResult
        c_Session = Session
        c_login = lpLogin
        If Not lpLogin Is Nothing Then
            With lpLogin
                txtName.Text = .Name
                cmbServers.Text = .Server
                txtUser.Text = .Login
                txtPass.Text = .Password
                ' A stored non-empty password ticks "save password"; an empty one leaves it
                ' unticked.
                chkSavePass.Checked = txtPass.Text <> ""
                cmbDatabases.Text = .Database
            End With
        End If
        Return ShowDialog()
    End Function

    ''' <summary>
    ''' Set after the first server enumeration so later dropdowns skip the network scan.
    ''' </summary>
    Private c_Runed As Boolean = False
    Private c_login As classLoginData

    ''' <summary>
    ''' c_login is not set here, so on a new form btnAdd_Click creates a new record.
    ''' </summary>
    Public Function AddConnection(ByVal Session As Session, ByVal frmOwner As Form) As DialogResult
        c_Session = Session
        Dim cpProc As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
        Dim cpWin As New NativeWindow()
        ' The main window handle is attached only while the modal dialog runs and is released once
        ' ShowDialog returns.
        cpWin.AssignHandle(cpProc.MainWindowHandle)
        AddConnection = ShowDialog(frmOwner)
        cpWin.ReleaseHandle()
    End Function
    Public Sub Main()
        Dim dTable As DataTable
        ' False means the enumeration is not limited to local instances, so it can take a while on
        ' a large network.
        dTable = SmoApplication.EnumAvailableSqlServers(False)
        If dTable.Rows.Count > 0 Then
            Dim rowServer As DataRow
            For Each rowServer In dTable.Rows
                cmbServers.Items.Add(rowServer("Name"))
            Next
        End If
    End Sub

    Private Sub ShowDatabases()
        ' The databases of the typed server, read with the typed user and password.
        cmbDatabases.Items.Clear()
        ' A separate temporary Session sharing FailScope is used, so the caller's own session is
        ' not affected by logging in as the typed user.
        Dim s As New Session(c_Session.FailScope)
        ' The list was cleared first, so a failed login leaves the dropdown empty.
        If Not s.Login(cmbServers.Text, txtUser.Text, txtPass.Text, "master") Then Exit Sub
        s.ExecuteReader("select name from sys.databases order by name", Sub(e)
                                                                            While e.Read
                                                                                cmbDatabases.Items.Add(e("name"))
                                                                            End While
                                                                        End Sub)
        s.Close()
    End Sub

    Private Sub cmbDatabases_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabases.DropDown
        ' Any error from the login or query is swallowed; the user just sees an empty or partial
        ' list.
        Try
            ShowDatabases()
        Catch exp As Exception
        End Try
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If txtName.Text = "" Then
            MsgBox("Укажите наименование подключения", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If cmbServers.Text = "" Then
            MsgBox("Укажите адрес сервера", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If cmbDatabases.Text = "" Then
            MsgBox("Укажите базу данных", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Only a new record gets a key and is added to the store; an edited record already belongs
        ' to it.
        If c_login Is Nothing Then
            c_login = New classLoginData
            c_login.Key = Guid.NewGuid
            c_Session.LoginStore.Add(c_login)
        End If
        With c_login
            .Name = txtName.Text
            .Server = cmbServers.Text
            .Login = txtUser.Text
            .Database = cmbDatabases.Text
            ' When unticked, the record keeps its previous password, which is empty for a new
            ' record.
            If chkSavePass.Checked Then
                .Password = txtPass.Text
            End If
        End With

        ' Saved for both new and edited records, since an edit changes the object already held by
        ' the store.
        c_Session.LoginStore.Save()

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmbServers_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServers.DropDown
        If c_Runed Then
            Exit Sub
        End If
        Main()
        c_Runed = True
    End Sub
End Class
End Namespace
