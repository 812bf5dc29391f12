Public Module mdlError
    ''' <summary>
    ''' Shows the error in frmDebug, on the main window's thread.
    ''' </summary>
    Public Sub RaiseDebugger(ByVal ex As Exception)
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()
        UI.Invoke(Sub()
                      Dim dlg As New frmDebug
                      dlg.Debug(ex, asm)
                  End Sub)
    End Sub
End Module
