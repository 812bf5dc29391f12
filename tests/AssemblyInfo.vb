' The UI tests drive the process's windows, so test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The library's My.Settings, as a program's .config file sets them; a test host has no entry
''' assembly, so Mono reads no .config for it and the tests set the values here.
''' </summary>
Public Module LibrarySettings
    Public Sub SetValue(ByVal name As String, ByVal value As String)
        Dim t = GetType(soldaro.services.Session).Assembly.GetType("soldaro.services.My.MySettings")
        Dim settings = DirectCast(t.GetProperty("Default").GetValue(Nothing), Configuration.SettingsBase)
        settings(name) = value
    End Sub
End Module

Public Module Loopback
    ''' <summary>A port of 127.0.0.1 that nothing listens on.</summary>
    Public Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function
End Module
