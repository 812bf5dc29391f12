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
