Imports SqlServerStandIn

''' <summary>A SQL Server stand-in in this process, with a fresh data folder, for the tests that use a session.</summary>
Public Class SqlStandIn
    Implements IDisposable
    ''' <summary>
    ''' These are the credentials the server is created with; NewSession logs in with the same pair.
    ''' </summary>
    Public Const Login As String = "sa"
    Public Const Password As String = "Secret1!"
    Public ReadOnly Server As TdsServer
    ''' <summary>
    ''' Each fixture instance gets a new GUID-named folder, so its databases start empty.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' Address reads the port back from Server.Port rather than using the 0 passed here.
        Server = New TdsServer(0, Folder, Login, Password, Environment.GetEnvironmentVariable("SQLSTANDIN_PFX"))
        ' The rows seeded here are id 1 "Чай" at 120.5 and id 2 "Кофе" at 300, which the session
        ' tests count and restore.
        Server.CreateDatabase("shop", "create table goods (id int primary key, name nvarchar(100), price float);" &
                              "insert into goods values (1, 'Чай', 120.5); insert into goods values (2, 'Кофе', 300);")
        Server.Start()
    End Sub

    Public ReadOnly Property Address As String
        Get
            ' This is the "host,port" form that SqlClient accepts as a Data Source.
            Return "localhost," & Server.Port
        End Get
    End Property

    Public Function NewSession(Optional ByVal db As String = "shop", Optional ByVal scope As String = "primary") As soldaro.services.Session
        Dim s As New soldaro.services.Session(scope)
        ' If login fails, the assertion message carries LastException, so the failure shows its
        ' cause.
        Assert.True(s.Login(Address, Login, Password, db), If(s.LastException Is Nothing, "", s.LastException.ToString))
        Return s
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub
End Class
