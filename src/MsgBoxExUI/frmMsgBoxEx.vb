' Shows a modal list of ctrlVariation rows and returns the ID of the row the user clicks. Every
' row added to vars gets an ID, and its Clicked event is routed to Clicked. Clicked stores the ID,
' allows the form to close and closes it with OK.
Namespace MsgBoxExUI
Public Class frmMsgBoxEx

    Private c_CanClose As Boolean = False
    ''' <summary>
    ''' Closing is cancelled until Clicked sets c_CanClose, unless there is no row to click or
    ''' Windows shuts down. The form has no control box.
    ''' </summary>
    Private Sub frmMsgBoxEx_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not c_CanClose AndAlso vars.Controls.Count > 0 AndAlso e.CloseReason <> CloseReason.WindowsShutDown
    End Sub
    Private selID As Integer = 0
    Private Sub frmMsgBoxEx_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub vars_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles vars.ControlAdded
        If TypeOf (e.Control) Is ctrlVariation Then
            With CType(e.Control, ctrlVariation)
                ' The ID is the control count after the add, so rows added to an empty vars are
                ' numbered 1, 2, 3 in order.
                .ID = vars.Controls.Count
                AddHandler .Clicked, AddressOf Clicked
            End With
        End If
    End Sub

    Public Sub Clicked(ByVal id As Integer)
        selID = id
        c_CanClose = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns 0 when the dialog ends without OK, which no row can return because row IDs start at
    ''' 1.
    ''' </summary>
    Public Function GetRes() As Integer
        If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return selID
        Else
            Return 0
        End If
    End Function

End Class
End Namespace
