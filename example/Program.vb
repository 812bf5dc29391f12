''' <summary>
''' The host's part, no more: the error handler, a session signed in through the profile dialog,
''' one query's result, and a report to open and mail through the SMTP server of build.sh.
''' Started with /debug it shows the session's log window.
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
        Dim databases = session.ExecuteScalar("select count(*) from sys.databases")
        If MsgBoxEx("Подключено: " & session.CurrentLogin.Server, "Баз данных на сервере: " & databases, Nothing, "", "Закрыть", "Открыть отчёт") = 2 Then
            Dim sender As New System.Xml.XmlDocument
            sender.LoadXml("<sender><smtp>127.0.0.1</smtp><smtpport>2525</smtpport><smtpssl>false</smtpssl><name>Демо</name>" &
                           "<address>demo@example.test</address><sign>Пример подписи</sign></sender>")
            MailSettings.DefaultSenders.Add(New MailSettings(sender.DocumentElement))
            Dim params As New ParamCollection
            params.Add("Баз данных", databases)
            Dim report = Reporting.frmReport.OpenReport(session, ".\report.rpt", params)
            If report IsNot Nothing Then Application.Run(report)
        End If
        session.Close()
    End Sub
End Module
