''' <summary>
''' The program's main window and the message boxes the library shows over it.
''' </summary>
Public Module UI
    ''' <summary>
    ''' The program's main form; may be Nothing.
    ''' </summary>
    Public Property PrimaryWindow As Form

    ''' <summary>
    ''' Runs the action on PrimaryWindow's thread when it needs to, else here.
    ''' </summary>
    Public Sub Invoke(ByVal action As Action)
        If PrimaryWindow IsNot Nothing AndAlso PrimaryWindow.IsHandleCreated AndAlso PrimaryWindow.InvokeRequired Then
            PrimaryWindow.Invoke(action)
        Else
            action()
        End If
    End Sub

    Public Sub [Error](ByVal text As String, ByVal owner As IWin32Window)
        MessageBox.Show(owner, text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub Warning(ByVal text As String, ByVal owner As IWin32Window)
        MessageBox.Show(owner, text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Sub Alert(ByVal text As String, ByVal owner As IWin32Window)
        MessageBox.Show(owner, text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Module
