''' <summary>
''' A modal window with an error's text, its stack and the assembly it came from.
''' </summary>
Public Class frmDebug
    Public Sub Debug(ByVal ex As Exception, ByVal asm As Reflection.Assembly)
        lblMessage.Text = ex.Message
        txtDetails.Text = ex.ToString & vbCrLf & vbCrLf & If(asm Is Nothing, "", asm.FullName)
        ShowDialog(UI.PrimaryWindow)
    End Sub
End Class
