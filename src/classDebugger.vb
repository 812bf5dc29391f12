' Sends unhandled exceptions from both Windows Forms threads and the app domain into a new
' frmDebug, along with the executing assembly. The handlers are attached in the constructor, so
' nothing is caught until an instance exists.
Imports System.Threading
Imports System.Reflection

<DebuggerNonUserCode()> _
Public Class classDebugger

    <DebuggerNonUserCode()> _
    Sub New()
        ' ThreadException covers exceptions raised on Windows Forms UI threads, while
        ' UnhandledException covers other threads.
        AddHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf Me.ApplicationException)
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf DomainException
        AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf Me.ResourceNotFound
        AddHandler AppDomain.CurrentDomain.TypeResolve, AddressOf Me.TypeNotFound
    End Sub

    ''' <summary>
    ''' Returning Nothing means this handler supplies no assembly, so resolution fails as if no
    ''' handler were attached.
    ''' </summary>
    Private Function ResourceNotFound(s As Object, e As System.ResolveEventArgs) As System.Reflection.Assembly
        Return Nothing
    End Function

    Private Function TypeNotFound(s As Object, e As System.ResolveEventArgs) As System.Reflection.Assembly
        Return Nothing
    End Function

    <DebuggerNonUserCode()> _
    Private Sub ApplicationException(sender As Object, e As ThreadExceptionEventArgs)
        ' Each exception builds its own frmDebug inside the lambda given to UI.Invoke.
        UI.Invoke(Sub()
                      Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                      Dim dlg As New frmDebug
                      dlg.Debug(e.Exception, asm)
                  End Sub)
    End Sub

    <DebuggerNonUserCode()> _
    Private Sub DomainException(sender As Object, e As UnhandledExceptionEventArgs)
        UI.Invoke(Sub()
                      Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                      Dim dlg As New frmDebug
                      ' ExceptionObject is typed Object, so it is cast to Exception before being
                      ' passed to Debug.
                      dlg.Debug(DirectCast(e.ExceptionObject, Exception), asm)
                  End Sub)
    End Sub

End Class
