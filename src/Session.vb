' Keeps one SQL Server connection per Session object, built from stored login data, and runs
' queries on it with reconnect and retry when errors occur. Execute, ExecuteScalar and both
' ExecuteReader forms share a pattern: stamp the idle clock, record the query, take the monitor,
' run the command, and on failure hand the exception to ParceException. ParceException returns
' True only after ReconnectDatabase has opened a fresh connection, and the caller then reruns the
' same command. Sessions made by Clone are kept as children and closed with their parent. An idle
' timer raises SessionIDLE once no query has run for TimeoutIDLE seconds.
Imports System.Data.SqlClient
Imports System.Threading

Public Class Session

    ''' <summary>
    ''' Passed to the callback form of ExecuteReader; when the query failed, Reader stays Nothing,
    ''' the indexer gives Nothing and Read gives False, so a callback's read loop simply never runs.
    ''' </summary>
    Public Class ReaderArgs
        Public SQL As String = ""
        Public IsOk As Boolean = False
        Public Reader As SessionReader

        Default Public ReadOnly Property Values(ByVal fieldid As String)
            Get
                If Reader IsNot Nothing Then
                    Return Reader(fieldid)
                End If
                Return Nothing
            End Get
        End Property
        Public Function Read() As Boolean
            If Reader IsNot Nothing Then
                Return Reader.Read
            Else
                Return False
            End If
        End Function
    End Class


    ''' <summary>
    ''' Replaced, not reused, by ReconnectDatabase and by the Connection getter, so other code
    ''' should not keep its own reference across failures.
    ''' </summary>
    Private c_connection As SqlConnection

    Private c_LoginStore As login.classLoginStore
    Private c_LoginData As login.classLoginData

    Private c_AutoReconnect As Boolean = True
    Private c_Debug As Boolean = False

    Private c_LastError As Exception
    Private c_LastQuery As String = ""
    Private _locked As Boolean = False

    Public Property ApplicationEx As String = ""

    Public Event Reconnected()
    Public Event Reconnection(ByVal attempt As Integer)
    Public Event ConnectionDropped()
    Public Event UserSwitch()


    Public Event SessionError(ByVal ex As Exception)
    Public Event SessionExecute(ByVal sql As String)
    Public Event SessionIDLE()


    ''' <summary>
    ''' Matched against the scope passed with SessionServerSwitch; only sessions whose scope matches
    ''' take the new server name.
    ''' </summary>
    Public Property FailScope As String = "primary"

    Public Property FailWaitConnection() As Boolean = False

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread, so SessionIDLE handlers do not
    ''' run on the UI thread.
    ''' </summary>
    Private WithEvents timer_IDLE As New Timers.Timer With {.Interval = 1000}
    Private c_idle As Integer = 0


    Private c_tran As SqlTransaction

    ''' <summary>
    ''' Set to Now by every Execute, ExecuteScalar, ExecuteReader and ExecuteCollection call; the
    ''' idle check measures from this value.
    ''' </summary>
    Private c_lastquerydate As Date = Now
    ''' <summary>
    ''' Zero stops the timer. Any other value restarts the idle count from now; for example, with 30
    ''' the check runs each second and fires 30 seconds after the last query.
    ''' </summary>
    Public Property TimeoutIDLE() As Integer
        Get
            Return c_idle
        End Get
        Set(ByVal value As Integer)
            c_idle = value
            If c_idle = 0 Then
                timer_IDLE.Stop()
            Else
                c_lastquerydate = Now
                timer_IDLE.Start()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fires only once: the timer stops itself and runs again only when TimeoutIDLE is set to a
    ''' nonzero value.
    ''' </summary>
    Private Sub timer_IDLE_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer_IDLE.Elapsed
        If DateDiff(DateInterval.Second, c_lastquerydate, Now) >= c_idle Then
            timer_IDLE.Stop()
            RaiseEvent SessionIDLE()
        End If
    End Sub
#Region "Checks"
    ''' <summary>
    ''' Goes through ExecuteScalar, so a dropped connection may be reconnected during the check; any
    ''' exception reaching here gives False.
    ''' </summary>
    Public Function CheckConnection() As Boolean
        Try
            If ExecuteScalar("select 1") <> 1 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public ReadOnly Property LastException() As Exception
        Get
            Return c_LastError
        End Get
    End Property

    ''' <summary>
    ''' True when a debugger is attached, when the command line contains /debug in any letter case,
    ''' or when the flag is set. Lock reads the flag field directly, so /debug alone does not turn
    ''' on its re-entry check.
    ''' </summary>
    Public Property IsDebug() As Boolean
        Get
            If Debugger.IsAttached Then Return True
            If InStr(Command, "/debug", CompareMethod.Text) > 0 Then Return True
            Return c_Debug
        End Get
        Set(ByVal value As Boolean)
            c_Debug = value
        End Set
    End Property
#End Region

#Region "CloseAndCopy"
    ''' <summary>
    ''' Copies the current server, database, login and password into the report's settings; a
    ''' message box is shown instead when either side is missing.
    ''' </summary>
    Public Sub AuthorizeReport(ByVal ro As Reporting.frmReport.ReportSettings)
        If c_LoginData Is Nothing Then MsgBox("Нет данных для авторизации") : Exit Sub
        If ro Is Nothing Then MsgBox("Нет данных от отчета для авторизации") : Exit Sub

        With ro
            .Server = c_LoginData.Server
            .Database = c_LoginData.Database
            .Username = c_LoginData.Login
            .Password = c_LoginData.Password
        End With
    End Sub
    ''' <summary>
    ''' Stops the idle timer, clears the login data and closes the connection, then closes every
    ''' linked child session, ignoring errors from each child.
    ''' </summary>
    Public Sub Close()
        If timer_IDLE IsNot Nothing Then
            timer_IDLE.Stop()
            timer_IDLE = Nothing
        End If
        c_LoginData = Nothing
        If c_connection IsNot Nothing Then c_connection.Close()
        c_connection = Nothing


        For Each ss As Session In c_childs
            Try
                ss.Close()
            Catch ex As Exception
            End Try
        Next
        c_childs.Clear()
        GC.Collect()
    End Sub
    Public Overloads Function Clone(Optional ByVal Database As String = "") As Session
        Return Clone(Database, True)
    End Function

    ''' <summary>
    ''' Requires a session that has already logged in. The copy inherits the fail scope, wait flag
    ''' and application name and opens its own connection, using the current database unless another
    ''' is given. Linked copies are closed by this session's Close. A failed login throws instead of
    ''' returning Nothing.
    ''' </summary>
    Public Overloads Function Clone(Optional ByVal Database As String = "",
                                    Optional ByVal Linked As Boolean = True) As Session
        If CurrentLogin Is Nothing Then Throw New Exception("Сессия не инициализирована. Копирование доступно только после инициализации сессии")
        Dim ss As New Session With {.FailScope = Me.FailScope, .FailWaitConnection = Me.FailWaitConnection}
        ss.ApplicationEx = Me.ApplicationEx
        With ss
            Dim success = .Login(CurrentLogin.Server, CurrentLogin.Login,
                                 CurrentLogin.Password,
                                 If(Database = "", CurrentLogin.Database, Database))
            If success Then
                If Linked Then c_childs.Add(ss)
                Return ss
            Else
                Throw New Exception("Не удалось инициализировать копию сессии")

            End If
        End With
    End Function
#End Region

#Region "Connections"
    ''' <summary>
    ''' Only stores the connection; no login data is set, so a later reopen in the Connection getter
    ''' uses the connection's own string.
    ''' </summary>
    Public Overloads Sub Login(ByVal connection As SqlConnection)
        c_connection = connection
    End Sub
    ''' <summary>
    ''' UI method for setup session
    ''' </summary>
    Public Overloads Function Login(Optional ByVal AllowEditConnections As Boolean = True) As Boolean
        ' Remembered before the form runs, so UserSwitch is raised only when a login already
        ' existed.
        Dim switch As Boolean = c_LoginData IsNot Nothing
        c_LoginStore = New login.classLoginStore
        With New login.frmLogin
            ' Editing of connections is offered only when the caller allows it and the store is
            ' not read-only.
            If .LoginForm(Me, AllowEditConnections AndAlso Not c_LoginStore.ReadOnly) = Windows.Forms.DialogResult.OK Then
                If switch Then RaiseEvent UserSwitch()
                Return True
            Else
                Return False
            End If
        End With
    End Function
    Public Property CurrentLogin As login.classLoginData
        Get
            Return c_LoginData
        End Get
        Set(ByVal value As login.classLoginData)
            ' Raised only when both the old and new values exist and their login names differ:
            ' changing from user a to user b raises UserSwitch, while the first assignment from
            ' Nothing does not.
            Dim f As Boolean = (c_LoginData IsNot Nothing And value IsNot Nothing) AndAlso c_LoginData.Login <> value.Login
            c_LoginData = value
            If f Then RaiseEvent UserSwitch()
        End Set
    End Property


    Public Property Connection As SqlConnection
        Get
            ' When the connection is not open, this reopens with the login's connection string (an
            ' opened connection's own string has lost the password), so the object returned may
            ' differ from the previous one.
            If c_connection.State = ConnectionState.Open Then
                Return c_connection
            Else
                c_connection.Close()
                c_connection = New SqlConnection(If(c_LoginData Is Nothing, c_connection.ConnectionString,
                    CreateConnectionString(c_LoginData.Server, c_LoginData.Login, c_LoginData.Password, c_LoginData.Database)))
                c_connection.Open()
                Return c_connection
            End If
        End Get
        Set(ByVal value As SqlConnection)
            c_connection = value
        End Set
    End Property
    Public ReadOnly Property ConnectionString As String
        Get
            If c_connection Is Nothing Then
                Return ""
            End If
            Return c_connection.ConnectionString
        End Get
    End Property
    ReadOnly Property LoginStore() As login.classLoginStore
        Get
            Return c_LoginStore
        End Get
    End Property
#End Region

#Region "Exec"
    ''' <summary>
    ''' With no argument it falls back to the stored login. It throws when the password is empty,
    ''' because the connection string could not be rebuilt.
    ''' </summary>
    Private Function ReconnectDatabase(ByVal logindata As login.classLoginData) As Boolean
        If logindata Is Nothing Then logindata = c_LoginData
        If logindata Is Nothing OrElse logindata.Password = "" Then Throw New Exception("Сведения об авторизации устарели, необходимо перезапустить приложение")

        ' Errors from closing the old connection are ignored, since it is dropped whatever its
        ' state.
        If c_connection IsNot Nothing Then
            Try
                c_connection.Close()
            Catch ex As Exception
            End Try
            c_connection = Nothing
            GC.Collect()
        End If

        c_connection = New SqlConnection(CreateConnectionString(logindata.Server, logindata.Login,
                                                                logindata.Password, logindata.Database))
        Try
            c_connection.Open()
            Return True
        Catch ex As Exception
            ' A failed open goes back through ParceException, which may call this method again for
            ' a retryable error.
            Return ParceException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Holds the last three queries, oldest first; PreviusQuerys returns this same array, so
    ''' callers see later shifts.
    ''' </summary>
    Private ReadOnly c_lastquerys() As String = {"", "", ""}
    ''' <summary>
    ''' Shifts each entry one place toward the start and writes the new query last: {a, b, c} plus d
    ''' becomes {b, c, d}.
    ''' </summary>
    Private Sub SwitchQuerys(ByVal newsql As String)
        For i As Integer = 0 To c_lastquerys.Length - 2
            c_lastquerys(i) = c_lastquerys(i + 1)
        Next


        Dim caller As String = ""
#If DEBUG Then
        If c_Debug Then
        End If
#End If
        c_lastquerys(c_lastquerys.Length - 1) = newsql & caller

    End Sub
    ''' <summary>
    '''  Executing sql query (yes, on current session)
    ''' </summary>
    ''' <param name="SQL">T-SQL query</param>
    ''' <returns>Return values: -1 as query fail, -2 - unknown error</returns>
    ''' <remarks>Execute always in mutex, so can run as parallel safe</remarks>
    Public Function Execute(ByVal SQL As String,
                            Optional ByVal IsLongTime As Boolean = False, Optional ByVal con As SqlConnection = Nothing) As Integer
        ' LastException is cleared here so that afterwards it holds only this call's error;
        ' ExecuteCollection relies on this.
        c_lastquerydate = Now
        c_LastError = Nothing
        c_LastQuery = SQL
        SwitchQuerys(SQL)
        If IsDebug Then RaiseEvent SessionExecute(c_LastQuery)
        Dim resl As Integer = -2
        ' The lock is held through retries and reconnects; every path out must pass Unlock or
        ' ParceLocked, or other threads stay blocked.
        Lock()
LoopQuery:
        Try
            ' The caller may pass its own connection, but a reconnect replaces only the session's
            ' connection, so a retry reuses the connection that was passed.
            Dim cmd As New SqlCommand(SQL, If(con Is Nothing, c_connection, con)) With {.CommandTimeout = 300}
            If c_tran IsNot Nothing Then
                cmd.Transaction = c_tran
            End If

            resl = cmd.ExecuteNonQuery
        Catch ex As Exception
            RaiseEvent SessionError(ex)
            ' Repeats for as long as ParceException reports a successful reconnect. Otherwise it
            ' returns -1; -2 is returned only if neither the command nor the handler set a value.
            If ParceLocked(ex) Then GoTo LoopQuery Else resl = -1
        End Try
        Unlock()
        Return resl
    End Function

    ''' <summary>
    ''' Получение таблицы значений
    ''' </summary>
    ''' <param name="SQL">T-SQL запрос</param>
    ''' <returns>Таблица</returns>
    <Obsolete("Необходимо использовать метод ExecuteReader(sql, callback, [timeout]) как threadsafe")>
    Public Function ExecuteReader(ByVal SQL As String, Optional ByVal IsLongTime As Boolean = False,
                                  Optional ByVal Connection As SqlConnection = Nothing) As SessionReader

        ' Older form that returns the reader. On success the lock is not released here; only the
        ' error path that gives up calls Unlock.
        c_lastquerydate = Now
        c_LastError = Nothing
        Dim resl As SessionReader
        c_LastQuery = SQL
        SwitchQuerys(SQL)
        If IsDebug Then RaiseEvent SessionExecute(c_LastQuery)
        Lock()
LoopQuery:
        Try
            Dim cmd As New SqlCommand(SQL, If(Connection Is Nothing, c_connection, Connection)) With {.CommandTimeout = 300}
            resl = New SessionReader(Me, cmd.ExecuteReader())
        Catch ex As Exception
            RaiseEvent SessionError(ex)
            If ParceLocked(ex) Then GoTo LoopQuery Else Unlock()
        End Try
        Return resl

    End Function

    ''' <summary>
    ''' Skips its own frame and lists at most ten callers, each as a new line with the type, the
    ''' method and, when symbols exist, the file and line. It is used only to record who holds the
    ''' lock.
    ''' </summary>
    Private Function StackTrace() As String
        Dim resl As String = ""
        Dim st As New StackTrace
        For i = 1 To st.FrameCount - 1
            Dim sf As StackFrame = st.GetFrame(i)
            resl += String.Format("{0}{1}.{2}", vbCrLf, sf.GetMethod.DeclaringType.FullName, sf.GetMethod().Name)
            Dim pp As String = sf.GetFileName
            If Not String.IsNullOrEmpty(pp) Then resl += String.Format(" at {0}:{1}", pp, sf.GetFileLineNumber)
            If i >= 10 Then Exit For
        Next

        Return resl
    End Function

    ''' <summary>
    ''' One monitor per session, shared by every query method and by SessionReader through the
    ''' Friend Lock and Unlock.
    ''' </summary>
    Dim c_sync As New Object
    Dim _locker As String = ""
    Friend Sub Lock()
        ' Monitor.IsEntered is true only when the calling thread already holds the lock. In debug
        ' mode that re-entry throws with the holder's stack; otherwise the monitor is entered
        ' again, and each entry needs its own exit.
        If Monitor.IsEntered(c_sync) Then
            If c_Debug Then
                Throw New Exception($"Connection in use: {_locker}")
            End If
        End If
        Monitor.Enter(c_sync)
        If c_Debug Then _locker = StackTrace()
    End Sub
    Friend Sub Unlock()
        Monitor.Exit(c_sync)
    End Sub
    Public Delegate Sub ReaderCallback(ByVal e As ReaderArgs)
    ''' <summary>
    ''' The callback gets the reader while the lock is held, so it must finish reading before
    ''' returning. The command uses the session's connection and the given timeout, with no
    ''' transaction attached.
    ''' </summary>
    Public Sub ExecuteReader(ByVal sql As String, ByVal reader As ReaderCallback,
                             Optional ByVal timeout As Integer = 60)
        ' Allows only one retry after a reconnect, unlike Execute and ExecuteScalar, which retry
        ' as long as reconnects succeed.
        Dim reexec As Boolean = True
        c_lastquerydate = Now
        c_LastError = Nothing

        c_LastQuery = sql
        SwitchQuerys(sql)
        If IsDebug Then RaiseEvent SessionExecute(c_LastQuery)
        Dim e As New ReaderArgs With {.SQL = sql}
        Dim cmd As SqlCommand
        Lock()
LoopQuery:
        cmd = New SqlCommand(sql, c_connection) With {.CommandTimeout = timeout}
        Try
            e.Reader = New SessionReader(Me, cmd.ExecuteReader())
            e.IsOk = True
        Catch ex As Exception
            RaiseEvent SessionError(ex)
            If reexec Then
                If ParceLocked(ex) Then
                    reexec = False
                    GoTo LoopQuery
                End If
            End If
        End Try
        ' Invoked whether the query succeeded or not; callbacks should check IsOk.
        reader.Invoke(e)
        ' When a reader exists, this method only closes it and does not call Unlock; Unlock runs
        ' here only when no reader was made.
        If e.Reader IsNot Nothing Then
            If Not e.Reader.IsClosed Then e.Reader.Close()
        Else
            Unlock()
        End If

    End Sub
    ''' <summary>
    ''' Returns Nothing on any error that cannot be retried; LastException then holds the error.
    ''' </summary>
    Public Function ExecuteScalar(ByVal SQL As String, Optional ByVal IsLongTime As Boolean = False,
                                  Optional ByVal Connection As SqlConnection = Nothing) As Object

        c_lastquerydate = Now
        c_LastError = Nothing
        c_LastQuery = SQL
        SwitchQuerys(SQL)
        If IsDebug Then RaiseEvent SessionExecute(c_LastQuery)
        Dim resl As Object
        ' Under the lock like Execute, so no other thread's command shares the connection.
        Lock()
LoopQuery:
        Try
            Dim cmd As New SqlCommand(SQL, If(Connection Is Nothing, c_connection, Connection)) With {.CommandTimeout = 300}
            If c_tran IsNot Nothing Then
                cmd.Transaction = c_tran
            End If
            resl = cmd.ExecuteScalar
        Catch ex As Exception
            RaiseEvent SessionError(ex)
            ' A retry runs only after a successful reconnect; otherwise the result falls back to
            ' Nothing.
            If ParceLocked(ex) Then GoTo LoopQuery
            resl = Nothing
        End Try
        Unlock()
        Return resl

    End Function
    ''' <summary>
    ''' ParceException for a method that holds the lock: the lock is released when no reconnect is
    ''' possible and ReconnectDatabase throws.
    ''' </summary>
    Private Function ParceLocked(ByVal ex As Exception) As Boolean
        Try
            Return ParceException(ex)
        Catch
            Unlock()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when ReconnectDatabase has opened a new connection, telling the caller to
    ''' retry. It looks at a wrapped SqlException one level deep. For severity class 20 and above,
    ''' numbers 53, 10060, 10054 and 11001 reconnect only when OnSessionServerRequest agrees, while
    ''' 121 reconnects at once. For classes 11 to 16, -2 also needs that agreement, 1205 reconnects
    ''' after a random pause and other numbers fail. An InvalidOperationException always reconnects.
    ''' </summary>
    Private Function ParceException(ByVal ex As Exception) As Boolean
        Diagnostics.Debug.Print("session: connection error: " + ex.ToString)
        c_LastError = ex
        If TypeOf (c_LastError) Is SqlException Then
            Dim sqlex As SqlException = c_LastError
            If sqlex.InnerException IsNot Nothing AndAlso TypeOf sqlex.InnerException Is SqlException Then
                sqlex = sqlex.InnerException
            End If

            ' A class 20 or higher error with any other number falls through to the final False.
            If sqlex.Class >= 20 Then
                If sqlex.Number = 53 Or
                    {10060, 10054, 11001}.Contains(sqlex.Number) Then
                    If PubliFailProtectorEvents.OnSessionServerRequest(Me) Then Return ReconnectDatabase(CurrentLogin)
                    Return False
                ElseIf sqlex.Number = 121 Then
                    Return ReconnectDatabase(CurrentLogin)
                End If
            ElseIf sqlex.Class >= 11 And sqlex.Class <= 16 Then
                If sqlex.Number = 18456 Then '''Ошибка доступа по паролю
                    Return False
                ElseIf sqlex.Number = -2 Then
                    If PubliFailProtectorEvents.OnSessionServerRequest(Me) Then Return ReconnectDatabase(CurrentLogin)
                    Return False
                ElseIf sqlex.Number = 1205 Then
                    ' The random wait of 50 to 299 ms spreads out retries from sessions that
                    ' failed at the same moment.
                    Thread.Sleep(New Random().Next(50, 300))
                    Return ReconnectDatabase(CurrentLogin)
                Else
                    Return False
                End If

            End If
        ElseIf TypeOf (c_LastError) Is InvalidOperationException Then
            Return ReconnectDatabase(CurrentLogin)
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' The newest query is the last element.
    ''' </summary>
    Public ReadOnly Property PreviusQuerys() As String()
        Get
            Return c_lastquerys
        End Get
    End Property
    Public ReadOnly Property PreviusQuery() As String
        Get
            Return c_LastQuery
        End Get
    End Property

#Region "INITIALIZATION"

    ''' <summary>
    ''' Subscribes this session to a shared server-switch event. The new server goes into
    ''' CurrentLogin, so the next reconnect builds its connection string with it.
    ''' </summary>
    Private Sub InitEventAndServices(ByVal source As Reflection.Assembly)
        AddHandler PubliFailProtectorEvents.SessionServerSwitch, Sub(scope As String, server As String)
                                                                     If scope = FailScope AndAlso
                                                                         CurrentLogin IsNot Nothing Then
                                                                         CurrentLogin.Server = server
                                                                     End If
                                                                 End Sub

        ' The log window runs on its own background thread with its own message loop, so it does
        ' not block the constructor; it is not modal, since Mono's ShowDialog would disable the
        ' program's windows of every thread. The /nosessiondebug switch turns it off.
        If IsDebug And InStr(Command, "/nosessiondebug", CompareMethod.Text) = 0 Then
            ' Mono hands every BackgroundWorker's completion to the thread that touched WinForms'
            ' context first; that is to be this thread, not the log window's, which ends with it.
            WindowsFormsSynchronizationContext.AutoInstall = True
            ' The frames passed to Start are those of the thread that built the session, so the
            ' log window opens with the assembly name followed by the creating call stack.
            Dim trd As New Thread(Sub(frames)
                                      Dim dd As New frmSessionLog
                                      dd.SetSession(Me)
                                      ' Mono aborts the background threads at exit, and one caught painting would report
                                      ' it to the error handler: the window is closed on its own thread before that.
                                      AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not dd.IsDisposed Then dd.Invoke(New Action(AddressOf dd.Close))
                                      dd.AddNewItem(source.FullName, frmSessionLog.MessageType.none)
                                      For Each c As StackFrame In frames
                                          dd.AddNewItem(c.ToString, frmSessionLog.MessageType.none)
                                      Next
                                      Application.Run(dd)
                                  End Sub)
            trd.IsBackground = True
            trd.Name = "SESSION DEBUG"
            trd.Start(New StackTrace(True).GetFrames)

        End If


    End Sub

    ''' <summary>
    ''' Debug mode starts on when a debugger is attached. GetCallingAssembly names the assembly that
    ''' created the session, and that name is written first in the log window.
    ''' </summary>
    Public Sub New()
        If Debugger.IsAttached Then
            c_Debug = True

        End If
        InitEventAndServices(Reflection.Assembly.GetCallingAssembly)
    End Sub
    ''' <summary>
    ''' The scope is set before subscribing, so switches for this scope apply from the start.
    ''' </summary>
    Public Sub New(ByVal scope As String)
        FailScope = scope
        InitEventAndServices(Reflection.Assembly.GetCallingAssembly)
    End Sub
#End Region

    Public Property NetworkLibrary As String = "dbmssocn"
    ''' <summary>
    ''' Pooling is off, so each new SqlConnection opens its own physical connection. The connect
    ''' timeout is 10 seconds and the driver retries a broken connection 15 times, 5 seconds apart.
    ''' The application name defaults to product name, version and company unless ApplicationEx is
    ''' set.
    ''' </summary>
    Private Function CreateConnectionString(ByVal server As String, ByVal uin As String, ByVal pass As String, ByVal db As String) As String
        Dim builder = New SqlConnectionStringBuilder With
        {.DataSource = server, .UserID = uin, .Password = pass, .InitialCatalog = db,
         .ConnectTimeout = 10, .Pooling = False, .CurrentLanguage = "Russian",
         .Encrypt = True, .TrustServerCertificate = False, .PacketSize = 8192, .ConnectRetryCount = 15, .ConnectRetryInterval = 5,
         .ApplicationName = If(String.IsNullOrEmpty(Me.ApplicationEx),
               $"{System.Windows.Forms.Application.ProductName}, {System.Windows.Forms.Application.ProductVersion}, {System.Windows.Forms.Application.CompanyName}",
               Me.ApplicationEx)}
        ' Mono's SqlClient has no NetworkLibrary (setting it throws); elsewhere it is set as before.
        If Type.GetType("Mono.Runtime") Is Nothing Then builder.NetworkLibrary = NetworkLibrary
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' CurrentLogin is set before opening so that a UserSwitch is raised on a change of user and so
    ''' that reconnects made by ParceException use the new credentials.
    ''' </summary>
    Public Overloads Function Login(ByVal server As String, ByVal uin As String, ByVal pass As String, ByVal db As String) As Boolean
        Dim ld As New login.classLoginData
        With ld
            .Server = server
            .Database = db
            .Login = uin
            .Password = pass
        End With
        CurrentLogin = ld
        Dim cnxstr As String = CreateConnectionString(server, uin, pass, db)

        Dim tmp As New SqlConnection(cnxstr)
        Try
            PubliFailProtectorEvents.OnSessionConnectionStatus(Me.FailScope, ld.Server, "Подключение к активному серверу")

            tmp.Open()
            c_connection = tmp
            ' On success the stored login is replaced by a fresh copy, so CurrentLogin no longer
            ' returns the object assigned above.
            c_LoginData = New login.classLoginData With {.Server = server, .Database = db, .Login = uin, .Password = pass}
            Return True
        Catch ex As Exception
            ' On failure ParceException may reconnect through ReconnectDatabase, in which case
            ' True is returned and the connection comes from there.
            Return ParceException(ex)
        End Try
    End Function

    Dim c_stop As Boolean = True

    ''' <summary>
    ''' Filled by Clone when Linked is set and emptied by Close.
    ''' </summary>
    Private ReadOnly c_childs As New List(Of Session)


    ''' <summary>
    ''' Joins the queries with line breaks and runs them as one batch inside a transaction, so
    ''' either all take effect or none do; for example, queries A and B become a single try block of
    ''' begin tran, A, B and commit.
    ''' </summary>
    Public Function ExecuteCollection(ByVal sql As Collections.Specialized.StringCollection,
                                      Optional isLong As Boolean = False) As Boolean
        c_lastquerydate = Now
        If sql Is Nothing Then Return False
        ' Checked first so that a broken connection is reconnected, or reported as False, before
        ' the batch starts.
        If CheckConnection() = False Then Return False
        Dim actions As String = ""
        For Each query As String In sql
            actions += If(actions = "", "", vbCrLf) & query


        Next
        ' An empty or missing collection gives False, not True.
        If actions <> "" Then
            actions = "SET NOCOUNT ON;" & vbCrLf &
                "SET XACT_ABORT ON;" & vbCrLf &
                "begin try" & vbCrLf &
                "    begin tran;" & vbCrLf &
                "    " & actions & vbCrLf &
                "    commit tran;" & vbCrLf &
                "end try" & vbCrLf &
                "begin catch" & vbCrLf &
                "    rollback tran;" & vbCrLf &
                vbTab & "declare @msg nvarchar(500) = ERROR_MESSAGE();" & vbCrLf &
                "    throw 50000, @msg, 1" & vbCrLf &
                "end catch"

            ' The catch block rolls back and throws error 50000 with the original message, so
            ' Execute sees a failure and records it in LastException.
            Me.Execute(actions)
            ' Success is judged by LastException, which Execute clears at its start, rather than
            ' by the row count.
            If Me.LastException Is Nothing Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
End Class
