' Replacement for Xceed Grid for .NET (Xceed.Grid.*): an owner-drawn WinForms control with
' columns, a column-manager header, data rows made from a template and a DataTable, fixed footer
' rows, row selection, and cell mouse events and drag-and-drop as the library uses them.
Namespace Xceed.Grid.Collections
    Public Class CellList
        Inherits List(Of Xceed.Grid.Cell)
        Friend Row As Xceed.Grid.CellRow

        Public Overloads Sub Add(ByVal c As Xceed.Grid.Cell)
            c.ParentRow = Row
            MyBase.Add(c)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal fieldName As String) As Xceed.Grid.Cell
            Get
                Dim c = Find(Function(x) x.FieldName = fieldName)
                If c Is Nothing Then Throw New ArgumentException("No cell for field " & fieldName)
                Return c
            End Get
        End Property
    End Class

    Public Class RowList
        Inherits List(Of Xceed.Grid.Row)
        Friend Grid As Xceed.Grid.GridControl

        Public Overloads Sub Add(ByVal r As Xceed.Grid.Row)
            Insert(Count, r)
        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal r As Xceed.Grid.Row)
            r.Attach(Grid)
            MyBase.Insert(index, r)
            Grid.Invalidate()
        End Sub
    End Class
End Namespace

Namespace Xceed.Grid
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
    End Enum

    Public Class GridElement
        Private c_visible As Boolean = True
        Public Property Tag As Object
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Overridable Property GridControl As GridControl

        Public Property Visible As Boolean
            Get
                Return c_visible
            End Get
            Set(value As Boolean)
                c_visible = value
                GridControl?.Invalidate()
            End Set
        End Property
    End Class

    Public Class VisualGridElement
        Inherits GridElement
        Public Event MouseDown As MouseEventHandler
        Public Event MouseMove As MouseEventHandler

        Friend Sub OnMouseDown(ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub

        Friend Sub OnMouseMove(ByVal e As MouseEventArgs)
            RaiseEvent MouseMove(Me, e)
        End Sub

        Public Function DoDragDrop(ByVal data As Object, ByVal allowedEffects As DragDropEffects) As DragDropEffects
            Return GridControl.DoDragDrop(data, allowedEffects)
        End Function
    End Class

    Public Class Column
        Inherits GridElement
        Public Property Title As String = ""
        Public Property VisibleIndex As Integer
        Public Property Width As Integer = 80
        Public Property FieldName As String = ""
        Public Property DataType As Type = GetType(String)

        Public Sub Initialize(ByVal fieldName As String, ByVal dataType As Type)
            Me.FieldName = fieldName
            Me.DataType = dataType
            If Title = "" Then Title = fieldName
        End Sub
    End Class

    Public Class Cell
        Inherits VisualGridElement
        Private c_value As Object
        Public Property FieldName As String = ""
        Friend Property ParentRow As CellRow

        Public Sub Initialize(ByVal fieldName As String)
            Me.FieldName = fieldName
        End Sub

        Public Overrides Property GridControl As GridControl
            Get
                Return ParentRow?.GridControl
            End Get
            Set(value As GridControl)
            End Set
        End Property

        Public Property Value As Object
            Get
                Return c_value
            End Get
            Set(value As Object)
                c_value = value
                GridControl?.Invalidate()
            End Set
        End Property
    End Class

    Public Class DataCell
        Inherits Cell
    End Class

    Public Class ValueCell
        Inherits Cell
    End Class

    Public Class ColumnManagerCell
        Inherits Cell
    End Class

    Public Class Row
        Inherits VisualGridElement
        ''' <summary>
        ''' CanBeCurrent is stored but never read. This grid has no current row and no keyboard
        ''' navigation, both of which Xceed Grid has.
        ''' </summary>
        Public Property CanBeCurrent As Boolean = True
        Public Property CanBeSelected As Boolean = True
        Public Property MinHeight As Integer = 18
        Public Property VerticalAlignment As VerticalAlignment = VerticalAlignment.Center

        Friend Overridable Sub Attach(ByVal grid As GridControl)
            GridControl = grid
        End Sub
    End Class

    Public Class CellRow
        Inherits Row
        Public ReadOnly Property Cells As New Collections.CellList With {.Row = Me}

        ''' <summary>A row without cells of its own gets one per column of the grid it joins.</summary>
        Friend Overrides Sub Attach(ByVal grid As GridControl)
            MyBase.Attach(grid)
            If Cells.Count = 0 Then
                For Each c In grid.Columns
                    Dim cell = NewCell()
                    cell.Initialize(c.FieldName)
                    Cells.Add(cell)
                Next
            End If
        End Sub

        Protected Overridable Function NewCell() As Cell
            Return New DataCell
        End Function
    End Class

    Public Class DataRow
        Inherits CellRow
        Implements System.ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ValueRow
        Inherits CellRow
        Protected Overrides Function NewCell() As Cell
            Return New ValueCell
        End Function
    End Class

    Public Class ColumnManagerRow
        Inherits CellRow
        Implements System.ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Protected Overrides Function NewCell() As Cell
            Return New ColumnManagerCell
        End Function
    End Class

    Public Class GridControl
        Inherits Control
        Public ReadOnly Property Columns As New List(Of Column)
        Public ReadOnly Property FixedHeaderRows As New Collections.RowList With {.Grid = Me}
        Public ReadOnly Property FixedFooterRows As New Collections.RowList With {.Grid = Me}
        Public ReadOnly Property DataRows As New Collections.RowList With {.Grid = Me}
        Public ReadOnly Property SelectedRows As New List(Of Row)
        Public Property DataRowTemplate As DataRow
        Public Event SelectedRowsChanged As EventHandler
        Private c_source As Object
        Private c_pressed As Cell

        Public Sub New()
            DoubleBuffered = True
            BackColor = SystemColors.Window
        End Sub

        ''' <summary>A DataTable: one data row a record, made from DataRowTemplate's cells.</summary>
        Public Property DataSource As Object
            Get
                Return c_source
            End Get
            Set(value As Object)
                c_source = value
                DataRows.Clear()
                SelectedRows.Clear()
                ' Only a DataTable yields rows, and each row is a copy of its record's values at
                ' the moment of assignment. Xceed Grid also binds other list sources and follows
                ' later changes to the table. Here a DataView or a list leaves the grid empty, and
                ' edits to the table show only after DataSource is set again.
                Dim table = TryCast(value, DataTable)
                If table IsNot Nothing Then
                    For Each rec As System.Data.DataRow In table.Rows
                        Dim r As New DataRow
                        For Each t In If(DataRowTemplate?.Cells, New Collections.CellList)
                            Dim c As New DataCell
                            c.Initialize(t.FieldName)
                            If table.Columns.Contains(t.FieldName) Then c.Value = rec(t.FieldName)
                            r.Cells.Add(c)
                        Next
                        DataRows.Add(r)
                    Next
                End If
                RaiseEvent SelectedRowsChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Function VisibleColumns() As List(Of Column)
            Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList
        End Function

        Private Function VisibleRows() As List(Of Row)
            Return FixedHeaderRows.Concat(DataRows).Concat(FixedFooterRows).Where(Function(r) r.Visible).ToList
        End Function

        Public Overloads Sub [Select](ByVal r As Row, ByVal add As Boolean)
            If Not add Then SelectedRows.Clear()
            If r IsNot Nothing AndAlso r.CanBeSelected AndAlso Not SelectedRows.Contains(r) Then SelectedRows.Add(r)
            Invalidate()
            RaiseEvent SelectedRowsChanged(Me, EventArgs.Empty)
        End Sub

        Private Function HitTest(ByVal p As Point, ByRef row As Row) As Cell
            Dim y = 0
            For Each r In VisibleRows()
                If p.Y >= y AndAlso p.Y < y + r.MinHeight Then
                    row = r
                    Dim x = 0
                    For Each c In VisibleColumns()
                        If p.X >= x AndAlso p.X < x + c.Width Then
                            Return TryCast(r, CellRow)?.Cells.Find(Function(cl) cl.FieldName = c.FieldName)
                        End If
                        x += c.Width
                    Next
                    Return Nothing
                End If
                y += r.MinHeight
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim r As Row = Nothing
            Dim c = HitTest(e.Location, r)
            ' Only a left press on an unselected data row changes the selection, and Ctrl adds to
            ' it. Shift ranges, and clicking an already selected row to narrow the selection, are
            ' not handled as they are in Xceed Grid.
            If TypeOf r Is DataRow AndAlso e.Button = MouseButtons.Left AndAlso Not SelectedRows.Contains(r) Then
                [Select](r, (ModifierKeys And Keys.Control) = Keys.Control)
            End If
            c_pressed = c
            c?.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim r As Row = Nothing
            Dim c = If(e.Button = MouseButtons.None, HitTest(e.Location, r), c_pressed)
            c?.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            c_pressed = Nothing
        End Sub

        Public Shadows Sub Invalidate()
            If IsHandleCreated AndAlso InvokeRequired Then
                BeginInvoke(New Action(AddressOf MyBase.Invalidate))
            ElseIf Not InvokeRequired Then
                MyBase.Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim y = 0
            ' Rows are stacked from the top at exactly MinHeight each, with no scrolling. Rows
            ' below the client area can be neither seen nor clicked, unlike Xceed Grid, which
            ' scrolls them into view.
            For Each r In VisibleRows()
                Dim x = 0
                Dim selected = SelectedRows.Contains(r)
                Dim back = If(selected, SystemColors.Highlight, If(r.BackColor.IsEmpty, If(TypeOf r Is ColumnManagerRow, SystemColors.Control, BackColor), r.BackColor))
                Dim fore = If(selected, SystemColors.HighlightText, If(r.ForeColor.IsEmpty, ForeColor, r.ForeColor))
                For Each c In VisibleColumns()
                    Dim rect As New Rectangle(x, y, c.Width, r.MinHeight)
                    Using b As New SolidBrush(back)
                        e.Graphics.FillRectangle(b, rect)
                    End Using
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, rect)
                    Dim text As String = ""
                    If TypeOf r Is ColumnManagerRow Then
                        text = c.Title
                    Else
                        Dim cell = TryCast(r, CellRow)?.Cells.Find(Function(cl) cl.FieldName = c.FieldName)
                        If cell IsNot Nothing AndAlso cell.Visible Then text = Convert.ToString(cell.Value)
                    End If
                    TextRenderer.DrawText(e.Graphics, text, Font, rect, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                    x += c.Width
                Next
                y += r.MinHeight
            Next
        End Sub
    End Class
End Namespace
