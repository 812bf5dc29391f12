''' <summary>
''' Lists what a session runs and the errors it meets, as they happen; the events come from the
''' session's own threads.
''' </summary>
Public Class frmSessionLog
    Public Enum MessageType
        none
        execute
        [error]
    End Enum

    Public Sub SetSession(ByVal s As Session)
        ' The window belongs to this thread from here on: an event raised on another thread before
        ' the window is shown is handed over to it.
        CreateHandle()
        Text = "Сессия: " & s.FailScope
        AddHandler s.SessionExecute, Sub(sql As String) AddNewItem(sql, MessageType.execute)
        AddHandler s.SessionError, Sub(ex As Exception) AddNewItem(ex.Message, MessageType.error)
    End Sub

    Public Sub AddNewItem(ByVal text As String, ByVal type As MessageType)
        If IsHandleCreated AndAlso InvokeRequired Then
            BeginInvoke(New Action(Of String, MessageType)(AddressOf AddNewItem), text, type)
            Exit Sub
        End If
        Dim li = lstLog.Items.Add(Now.ToString("HH:mm:ss"))
        li.SubItems.Add(text)
        If type = MessageType.error Then li.ForeColor = Color.Red
        If type = MessageType.execute Then li.ForeColor = Color.Navy
    End Sub
End Class
