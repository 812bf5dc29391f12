' A user-drawn panel that shows one login entry's name and server inside a balloon outline. An
' expander picture toggles the panel between a collapsed height of 28 and an expanded height of
' 78. Outside a terminal-server session, the change is animated by a timer that steps the height
' each tick. In a terminal session, the height is set directly.
Imports System.Net.Sockets

Public Class RemoteLoginControl
    Private c_client As TcpClient
    ''' <summary>
    ''' True while painting, so any Resize raised during DrawBaloon does not call Refresh and start
    ''' another paint.
    ''' </summary>
    Private c_BlockUpdate As Boolean = False

    Private c_Hovered As Boolean = False
    Private c_logindata As login.classLoginData
    Private c_index As Integer
    ''' <summary>
    ''' Pixels added per timer tick. Its sign tells the tick handler which way to resize.
    ''' </summary>
    Private c_resizeoffset As Integer = 1

    Public Property LoginData As login.classLoginData
        Set(value As login.classLoginData)
            c_logindata = value
            ' Setting the data refreshes the labels at once. Setting Nothing leaves them as they
            ' were.
            LoadInfo()
        End Set
        Get
            Return c_logindata
        End Get
    End Property

    Public Property Index As Integer
        Set(value As Integer)
            c_index = value
        End Set
        Get
            Return c_index
        End Get
    End Property

    Private Sub LoadInfo()
        If c_logindata Is Nothing Then Exit Sub
        ' Loading data puts the panel back in the collapsed state.
        Me.Height = 28

        lblTitle.Text = c_logindata.Name
        With lnkAutoInsert
            ' The link sits just to the right of the title, so it depends on the title's width
            ' after the new text is set.
            .Left = lblTitle.Left + lblTitle.Width
            .Top = 7
        End With
        lblServer.Text = "сервер: " & c_logindata.Server
    End Sub

    <DebuggerNonUserCode()>
    Private Sub RemoteLoginControl_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        c_BlockUpdate = True
        DrawBaloon(3, Me, e.Graphics, Pens.Gray, Color.WhiteSmoke)
        c_BlockUpdate = False
    End Sub

    Private Sub RemoteLoginControl_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If c_BlockUpdate Then Exit Sub
        Me.Refresh()
    End Sub

    Public Function Connect(ByVal server As String)
        Return Nothing
    End Function
    
    Private Sub RePositionControls()
    End Sub
    Private Sub picExpander_Click(sender As Object, e As EventArgs) Handles picExpander.Click
        ' A height of exactly 28 is treated as collapsed. Any other height collapses the panel.
        If Me.Height = 28 Then
            picExpander.Image = My.Resources.Resources.expand_up
            RunResize(6)
        Else
            picExpander.Image = My.Resources.Resources.expand_down
            RunResize(-6)
        End If
    End Sub


    Private Sub RunResize(ByVal offset As Integer)
        If SystemInformation.TerminalServerSession Then
            ' The height jumps straight to its target without using the timer.
            If offset > 0 Then Me.Height = 78 Else Me.Height = 28
        Else
            c_resizeoffset = offset
            tmrResize.Start()
        End If
    End Sub

    Private Sub tmrResize_Tick(sender As Object, e As EventArgs) Handles tmrResize.Tick
        ' Expanding steps 28, 34 … 76, 82 and stops on the next tick, so it ends at 82. Collapsing
        ' from 82 by -6 lands exactly on 28.
        If c_resizeoffset > 0 Then
            If Me.Height < 78 Then
                Me.Height += c_resizeoffset
            Else
                tmrResize.Stop()
            End If
        Else
            If Me.Height > 28 Then
                Me.Height += c_resizeoffset
            Else
                tmrResize.Stop()
            End If
        End If
    End Sub

End Class
