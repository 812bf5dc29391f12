''' <summary>
''' Drives modal windows as a user would: each step waits for a visible form that fits, then acts
''' on it, from a timer on the test's own UI thread.
''' </summary>
Public Class UiDriver
    Private ReadOnly c_steps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private WithEvents c_timer As New Timer With {.Interval = 100}
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)

    Public Function [When](Of T As Form)(ByVal act As Action(Of T), Optional ByVal ready As Func(Of T, Boolean) = Nothing) As UiDriver
        c_steps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) TypeOf f Is T AndAlso (ready Is Nothing OrElse ready(DirectCast(f, T))), Sub(f) act(DirectCast(f, T))))
        c_timer.Start()
        Return Me
    End Function

    ''' <summary>Waits for a message box, keeps its text and closes it.</summary>
    Public Function Message() As UiDriver
        c_steps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType.Name = "MessageBoxForm",
            Sub(f)
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.Close()
            End Sub))
        c_timer.Start()
        Return Me
    End Function

    Public ReadOnly Property Done As Boolean
        Get
            Return c_steps.Count = 0
        End Get
    End Property

    Private Sub c_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles c_timer.Tick
        If c_steps.Count = 0 Then
            c_timer.Stop()
            Exit Sub
        End If
        Dim stp = c_steps.Peek
        ' Only the newest window, the one a modal dialog puts on top, is acted on.
        Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible)
        If f Is Nothing OrElse Not stp.Key.Invoke(f) Then Exit Sub
        c_steps.Dequeue()
        ' Acted on after this tick, so a dialog the action opens leaves the timer free to tick.
        f.BeginInvoke(New Action(Sub()
                                     Try
                                         stp.Value.Invoke(f)
                                     Catch ex As Exception
                                         Errors.Add(ex)
                                         f.Close()
                                     End Try
                                 End Sub))
    End Sub

    Public Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Shared Sub Click(ByVal parent As Control, ByVal name As String)
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    Public Shared Sub Type(ByVal parent As Control, ByVal name As String, ByVal text As String)
        Find(Of Control)(parent, name).Text = text
    End Sub
End Class
