Imports System.Windows.Forms

Public Class TreeViewEx

    ''' <summary>
    ''' HideSelection stops the tree's own highlight once focus leaves, so the colors this class
    ''' sets show which node is selected.
    ''' </summary>
    Public Sub New(ByRef tw As System.Windows.Forms.TreeView)
        c_tw = tw
        c_tw.FullRowSelect = True
        c_tw.HideSelection = True
    End Sub

    Private WithEvents c_tw As System.Windows.Forms.TreeView

    Private c_prev As TreeNode = Nothing

    Private Sub c_tw_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles c_tw.AfterSelect
        'deselect previous
        If Not c_prev Is Nothing Then
            With c_prev
                .BackColor = c_tw.BackColor
                .ForeColor = c_tw.ForeColor
            End With
        End If

    End Sub
    ''' <summary>
    ''' When the tree validates, for example as focus leaves, the selected node is painted in
    ''' highlight colors and remembered so the next AfterSelect can clear it.
    ''' </summary>
    Private Sub c_tw_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles c_tw.Validating
        If c_tw.SelectedNode Is Nothing Then Return
        With c_tw.SelectedNode
            .BackColor = SystemColors.Highlight
            .ForeColor = SystemColors.HighlightText
        End With
        c_prev = c_tw.SelectedNode
    End Sub

    Public Shared Sub AttachHighlighter(ByVal tw As System.Windows.Forms.TreeView)
        ' No variable is needed: the tree's event handlers reference the instance, so it lives as
        ' long as the tree does.
        Dim highlighter As New soldaro.services.TreeViewEx(tw)
    End Sub
End Class
