''' <summary>
''' The host's part, no more: the error handler, a session signed in through the profile dialog,
''' and one query's result. Started with /debug it shows the session's log window.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Dim debugger As New classDebugger
        Dim session As New Session
        ' With /debug the log window starts on a thread of its own; Mono's libgdiplus breaks when two
        ' threads make their first fonts at once, so the dialog waits until that window is up.
        Do While session.IsDebug AndAlso Application.OpenForms.Count = 0
            Threading.Thread.Sleep(100)
        Loop
        If Not session.Login() Then Exit Sub
        Dim tasks = session.ExecuteScalar("select count(*) from sys.databases")
        MsgBoxEx("Подключено: " & session.CurrentLogin.Server, "Баз данных на сервере: " & tasks, Nothing, "", "Закрыть")
        session.Close()
    End Sub
End Module
