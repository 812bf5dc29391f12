''' <summary>
''' The events that join sessions and their FailProtector: a session asks for a server, the
''' protector of its scope restores one, and every session of that scope takes it.
''' </summary>
Public Module PubliFailProtectorEvents
    Public Class SessionConnetionArgs
        Public Property Session As Session
        Public Property Restored As Boolean = False
    End Class

    Public Event SessionServerRequest(ByVal e As SessionConnetionArgs)
    Public Event SessionServerSwitch(ByVal scope As String, ByVal server As String)
    Public Event SessionConnectionStatus(ByVal scope As String, ByVal server As String, ByVal text As String)
    Public Event SessionTotalConnectionFail(ByVal s As Session, ByVal attempt As Integer)
    Public Event SessionTotalConnectionFailCompleted(ByVal s As Session)

    Private c_status As frmFailSafeStatus

    ''' <summary>
    ''' Returns True when a server was restored; then every session of the scope takes it.
    ''' </summary>
    Public Function OnSessionServerRequest(ByVal s As Session) As Boolean
        Dim e As New SessionConnetionArgs With {.Session = s}
        RaiseEvent SessionServerRequest(e)
        If e.Restored Then RaiseEvent SessionServerSwitch(s.FailScope, s.CurrentLogin.Server)
        Return e.Restored
    End Function

    Public Sub OnSessionConnectionStatus(ByVal scope As String, ByVal server As String, ByVal text As String)
        RaiseEvent SessionConnectionStatus(scope, server, text)
    End Sub

    ''' <summary>
    ''' Shows the top-most "restoring" window while no server answers.
    ''' </summary>
    Public Sub OnSessionTotalConnectionFail(ByVal s As Session, ByVal attempt As Integer)
        RaiseEvent SessionTotalConnectionFail(s, attempt)
        If c_status Is Nothing Then
            c_status = New frmFailSafeStatus
            c_status.Show()
        End If
    End Sub

    Public Sub OnSessionTotalConnectionFailCompleted(ByVal s As Session)
        RaiseEvent SessionTotalConnectionFailCompleted(s)
        If c_status IsNot Nothing Then
            c_status.Close()
            c_status = Nothing
        End If
    End Sub
End Module
