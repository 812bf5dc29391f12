Imports Xceed.Grid

Namespace XceedEx
Public Class GridDragHandler
    Public Class DragData
        Public data As Object
        Public cancel As Boolean = False
        Public sender As Object
        Public sourcecell As Xceed.Grid.DataCell
    End Class

    Public Event StartDrag(ByRef e As GridDragHandler.DragData)

    ''' <summary>
    ''' The Tag of each selected row, captured when the left button is pressed.
    ''' </summary>
    Private c_dragdata As Collection
    Private c_point As Point
    Private c_cursorpos As Point
    Private c_allowedeffects As DragDropEffects = DragDropEffects.Move

    ''' <summary>
    ''' A left press records the Tag of each row selected in the cell's grid, plus the press
    ''' position. Any other button clears both.
    ''' </summary>
    Private Sub Cell_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            c_dragdata = New Collection
            For Each row As Xceed.Grid.DataRow In DirectCast(sender, Xceed.Grid.Cell).GridControl.SelectedRows
                c_dragdata.Add(row.Tag)
            Next
            c_point.X = e.X
            c_point.Y = e.Y
        Else
            c_point = New Point
            c_dragdata = Nothing
        End If
    End Sub

    Public Property AllowEffects() As DragDropEffects
        Get
            Return c_allowedeffects
        End Get
        Set(ByVal value As DragDropEffects)
            c_allowedeffects = value
        End Set
    End Property

    Private Sub Cell_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Comparing with Nothing checks for the empty Point (0,0). After a reset, or after a press
        ' at exactly 0,0, movement starts no drag.
        If c_point = Nothing OrElse e.Button <> MouseButtons.Left Then
            'reset
            c_point = New Point
            c_dragdata = Nothing
            Exit Sub
        End If
        ' A move of more than 2 pixels on either axis starts the drag: a press at (10,10) and a
        ' move to (13,10) gives 3. Clearing c_point keeps the same press from starting a second
        ' drag.
        If Math.Abs(e.X - c_point.X) > 2 Or Math.Abs(e.Y - c_point.Y) > 2 Then
            c_point = Nothing
            Dim dd As New DragData
            dd.data = c_dragdata
            dd.sourcecell = sender
            ' Handlers get the DragData by reference and can set cancel or change data. The
            ' DragData object itself is what gets dragged.
            RaiseEvent StartDrag(dd)
            If Not dd.cancel Then DirectCast(sender, Xceed.Grid.VisualGridElement).DoDragDrop(dd, c_allowedeffects)
        End If
    End Sub

    Public Sub AddRow(ByVal r As Xceed.Grid.DataRow)
        For Each c As DataCell In r.Cells
            AddCell(c)
        Next
    End Sub

    ''' <summary>
    ''' Only cells registered here, directly or through AddRow, can start a drag.
    ''' </summary>
    Public Sub AddCell(ByVal c As Xceed.Grid.DataCell)
        AddHandler c.MouseDown, AddressOf Cell_MouseDown
        AddHandler c.MouseMove, AddressOf Cell_MouseMove
    End Sub
End Class
End Namespace
