' Checks whether the network, the default gateway, an internet address and configured servers
' answer, and moves a session onto a server that responds when its connection fails. Each Server
' carries its own ping or TCP tests and a 30-second "dead" mark, so servers that just failed are
' skipped in later rounds. Each instance subscribes in its constructor to the shared
' SessionServerRequest event and handles only sessions whose FailScope equals its Scope.
' RestoreConnection tries main servers first and alternatives second. It clears every dead mark
' after a failed round and pauses about five seconds. It repeats until some server answers.
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Public Class FailProtector


    ''' <summary>
    ''' A reachable endpoint, identified by IP. Tests decide whether it answers. IsAlternative puts
    ''' it in the second, fallback pass of RestoreConnection.
    ''' </summary>
    Public Class Server
        Public Class ServerTest
            Public Enum TestType
                ping
                tcpconnection
            End Enum
            Public Property IP As String
            Public Property Port As Integer
            Public Property Type As TestType = TestType.ping
        End Class
        Public Property IP As String
        Public Property Title As String
        Public Property IsAlternative As Boolean = False
        Public Property Tests As New List(Of ServerTest)
        ''' <summary>
        ''' Date.MinValue means "not dead". Any other value is the moment Die was last called.
        ''' </summary>
        Public Property LastDie As Date = Date.MinValue
        Public Sub Die()
            LastDie = Now
        End Sub
        Public Sub UnDie()
            LastDie = Date.MinValue
        End Sub
        ''' <summary>
        ''' True only for fewer than 30 seconds after Die; reading it later also clears the mark.
        ''' Example: Die at 10:00:00 gives True at 10:00:20, then False at 10:00:31 with LastDie
        ''' reset.
        ''' </summary>
        Public ReadOnly Property IsDie As Boolean
            Get
                If LastDie = Date.MinValue Then
                    Return False
                ElseIf DateDiff(DateInterval.Second, LastDie, Now) < 30 Then
                    Return True
                Else
                    LastDie = Date.MinValue
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tests run in order and the first success returns True; with no tests the result is
        ''' False. A failed ping or TCP connect moves on to the next test.
        ''' </summary>
        Public Function CheckServer() As Boolean
            Dim pinger As New Ping
            For Each test As ServerTest In Tests
                If test.Type = ServerTest.TestType.ping Then
                    Try
                        If pinger.Send(test.IP).Status = System.Net.NetworkInformation.IPStatus.Success Then
                            Return True
                        End If
                    Catch ex As Exception
                    End Try
                ElseIf test.Type = ServerTest.TestType.tcpconnection Then
                    Dim tc As TcpClient
                    Try
                        tc = New TcpClient

                        ' Connect blocks until the connection is made or throws. The socket is
                        ' closed at once, since only reachability matters.
                        tc.Connect(test.IP, test.Port)
                        tc.Close()
                        Return True
                    Catch ex As Exception
                    End Try

                    tc.Close()
                    tc = Nothing
                    GC.Collect()
                End If
            Next
            Return False
        End Function
    End Class

    Public Shared Function CheckLAN() As Boolean
        Return Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable
    End Function
    ''' <summary>
    ''' Returns the first gateway address of the first interface that is up and has a gateway, or
    ''' Nothing when there is none.
    ''' </summary>
    Public Shared Function GetGateway() As String
        For Each n As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            If n.OperationalStatus = OperationalStatus.Up And n.GetIPProperties.GatewayAddresses.Count > 0 Then
                Return n.GetIPProperties.GatewayAddresses(0).Address.ToString
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pings the address chosen by GetGateway, so it depends on that interface order.
    ''' </summary>
    Public Shared Function CheckGateway() As Boolean
        Dim gw = GetGateway()
        Dim pinger As New System.Net.NetworkInformation.Ping
        Return pinger.Send(gw).Status = System.Net.NetworkInformation.IPStatus.Success
    End Function

    Public Shared Function CheckInternet() As Boolean
        Dim pinger As New System.Net.NetworkInformation.Ping
        ' The target comes from application settings, not from the Servers list.
        Return pinger.Send(My.Settings.CheckInternetAddress).Status = System.Net.NetworkInformation.IPStatus.Success
    End Function

    Public Property Servers As New List(Of Server)

    ''' <summary>
    ''' Linear search by exact IP string; the first match wins and no match gives Nothing.
    ''' </summary>
    Private Function GetServer(ByVal ip As String) As Server
        For Each s As Server In Servers
            If s.IP = ip Then
                Return s
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False straight away with no servers. Otherwise it loops until some server answers,
    ''' then returns True with s.CurrentLogin.Server pointing at it.
    ''' </summary>
    Private Function RestoreConnection(ByVal s As soldaro.services.Session) As Boolean
        If Servers.Count = 0 Then Exit Function

        ' Counts failed rounds. A nonzero value means a total-fail event was raised, so success
        ' must raise the matching completion event.
        Dim i As Integer = 0

        Do While True
            ' Re-read each round because only a successful switch changes the session's server.
            Dim sv As Server = GetServer(s.CurrentLogin.Server)
            Dim ip As String = ""
            If sv IsNot Nothing Then

                ' The current server is kept if it is a main server that answers; an alternative
                ' one is tested again only after the main servers, with the other alternatives.
                If Not sv.IsAlternative Then
                    If sv.CheckServer Then
                        If i > 0 Then
                            PubliFailProtectorEvents.OnSessionTotalConnectionFailCompleted(s)
                        End If
                        Return True
                    End If

                    sv.Die()

                    ' Remembers the failed current server so the passes below skip it this round,
                    ' even before its dead mark is checked.
                    ip = sv.IP
                End If
            End If

            'основные ip
            For Each v As Server In Servers
                ' Servers marked dead in the last 30 seconds are skipped, so a round does not
                ' retest them.
                If v.IP <> ip And Not v.IsAlternative And Not v.IsDie Then
                    PubliFailProtectorEvents.OnSessionConnectionStatus(Scope, v.IP, "Проверка доcтупности сервера """ & v.Title & """")
                    If v.CheckServer Then
                        s.CurrentLogin.Server = v.IP
                        PubliFailProtectorEvents.OnSessionConnectionStatus(Scope, v.IP, "Переключение на сервер: """ & v.Title & """")

                        If i > 0 Then
                            PubliFailProtectorEvents.OnSessionTotalConnectionFailCompleted(s)
                        End If

                        Return True
                    End If
                End If

            Next

            'если соединение не пошло через основные ip, ищем резервные
            For Each v As Server In Servers
                If v.IP <> ip And v.IsAlternative And Not v.IsDie Then
                    PubliFailProtectorEvents.OnSessionConnectionStatus(Scope, v.IP, "Проверка доcтупности альтернативного сервера """ & v.Title & """")
                    If v.CheckServer Then
                        PubliFailProtectorEvents.OnSessionConnectionStatus(Scope, v.IP, "Переключение на альтернативный сервер: """ & v.Title & """")
                        If i > 0 Then
                            PubliFailProtectorEvents.OnSessionTotalConnectionFailCompleted(s)
                        End If

                        ' Only a responding server is written back to the session; failed
                        ' candidates leave it unchanged.
                        s.CurrentLogin.Server = v.IP
                        Return True
                    End If
                End If

            Next
            'подняты мертвые
            For Each v As Server In Servers
                ' Every server gets another chance next round, including ones that failed just
                ' now.
                v.UnDie()
            Next
            'нет связи c сервером
            i += 1
            ' Reports the round number, e.g. 1 after the first full failure, 2 after the next.
            PubliFailProtectorEvents.OnSessionTotalConnectionFail(s, i)

            ' 50 sleeps of 100 ms give about a 5-second pause. DoEvents keeps the calling thread's
            ' window messages flowing while the loop blocks it.
            For j As Integer = 1 To 50
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Next
        Loop

    End Function

    Private ReadOnly c_failscope As String = ""

    Public ReadOnly Property Scope As String
        Get
            Return c_failscope
        End Get
    End Property

    Public Sub New(ByVal scope As String)
        c_failscope = scope
        ' The handler sets e.Restored only for sessions in this scope. Other instances with
        ' different scopes ignore the same event.
        AddHandler PubliFailProtectorEvents.SessionServerRequest, Sub(e As PubliFailProtectorEvents.SessionConnetionArgs)
                                                                      If e.Session.FailScope = Me.Scope Then
                                                                          e.Restored = RestoreConnection(e.Session)
                                                                      End If
                                                                  End Sub
    End Sub

End Class
