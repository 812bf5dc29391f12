' Drives XceedEx's grid helpers on a real shown form: a footer row that sums the selected rows,
' and a handler that starts a drag when pressed rows are moved. What the grid does through its
' message queue shows only after Wait pumps messages. The tests therefore pair Thread.Sleep, which
' lets nothing run, with Wait to show the delay.
Imports soldaro.services
Imports Xceed.Grid

Public Class GridTests
    ''' <summary>A grid of three goods (name, price) on a shown form.</summary>
    Private Shared Function Goods(ByVal host As Form) As GridControl
        Dim grid As New GridControl With {.Dock = DockStyle.Fill}
        Dim template As New DataRow
        For Each name In {"name", "price"}
            Dim col As New Column
            col.Initialize(name, GetType(String))
            grid.Columns.Add(col)
            Dim cell As New DataCell
            cell.Initialize(name)
            template.Cells.Add(cell)
        Next
        grid.DataRowTemplate = template
        Dim table As New DataTable
        table.Columns.Add("name", GetType(String))
        table.Columns.Add("price", GetType(Double))
        table.Rows.Add("Чай", 120.5)
        table.Rows.Add("Кофе", 300.0)
        table.Rows.Add("Сахар", 60.25)
        grid.DataSource = table
        host.Controls.Add(grid)
        host.Show()
        Return grid
    End Function

    Private Shared Sub Wait(ByVal ms As Integer)
        Dim until = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub SummaryRowSumsTheSelectedRows()
        Using host As New Form
            Dim grid = Goods(host)
            XceedEx.SelectedSummaryRow.AddRow(grid, "price")
            Dim summary = DirectCast(grid.FixedFooterRows(0), CellRow)
            ' False replaces the selection and True adds to it, so rows 0 and 2 end up selected.
            grid.Select(grid.DataRows(0), False)
            grid.Select(grid.DataRows(2), True)
            ' The row changes on the grid's thread only, once it takes its messages.
            Threading.Thread.Sleep(700)
            Assert.False(summary.Visible)
            Wait(700)
            Assert.True(summary.Visible)
            ' The sum of the selected prices: 120.5 from row 0 plus 60.25 from row 2.
            Assert.Equal(180.75, summary.Cells("price").Value)
            Assert.False(summary.Cells("name").Visible)
            ' With one row selected, the footer is hidden at once and stays hidden after the
            ' grid's messages run.
            grid.Select(grid.DataRows(1), False)
            Assert.False(summary.Visible)
            Wait(700)
            Assert.False(summary.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PressAndMoveStartsADragOfTheSelectedRows()
        Using host As New Form
            Dim grid = Goods(host)
            Dim handler As New XceedEx.GridDragHandler With {.AllowEffects = DragDropEffects.Copy}
            Dim dragged As New List(Of Object), veto = False, keys = 0
            ' Mono's drag keeps its own message loop until a button is released or Escape is pressed:
            ' no mouse is pressed here, so an Escape is queued for it.
            Dim winforms = GetType(Control).Assembly, msg = winforms.GetType("System.Windows.Forms.Msg")
            Dim post = winforms.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public,
                                                                                     Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
            AddHandler handler.StartDrag, Sub(ByRef e As XceedEx.GridDragHandler.DragData)
                                              dragged.AddRange(DirectCast(e.data, Collection).Cast(Of Object))
                                              e.cancel = veto
                                              ' &H100 is Win32's WM_KEYDOWN and 27 is the Escape
                                              ' virtual key. The message type is taken from Mono's
                                              ' internal Msg enum because PostMessage there is not
                                              ' public.
                                              post.Invoke(Nothing, {grid.Handle, [Enum].ToObject(msg, &H100), New IntPtr(27), IntPtr.Zero})
                                          End Sub
            For Each r As DataRow In grid.DataRows
                ' StartDrag's data holds the tags set here to the names, as the assertion below
                ' shows.
                r.Tag = r.Cells("name").Value
                handler.AddRow(r)
            Next
            grid.Select(grid.DataRows(0), False)
            ' OnMouseDown and OnMouseMove are protected, so they are called by reflection with the
            ' left button at x 10.
            Dim mouse = Sub(name As String, y As Integer) grid.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, 10, y, 0)})
            grid.Select(grid.DataRows(2), True)
            mouse("OnMouseDown", 45)
            ' A move of one pixel from the press starts no drag. A move of four does, and the drag
            ' carries both selected rows.
            mouse("OnMouseMove", 46)
            Assert.Empty(dragged)
            mouse("OnMouseMove", 49)
            Assert.Equal({"Чай", "Сахар"}, dragged)
            ' A handler's cancel stops the drag, so its loop takes no Escape and the grid gets it.
            AddHandler grid.KeyDown, Sub() keys += 1
            veto = True
            mouse("OnMouseDown", 45)
            mouse("OnMouseMove", 49)
            Application.DoEvents()
            ' DoEvents delivers the posted Escape to the grid, and the KeyDown handler counts it
            ' once.
            Assert.Equal(1, keys)
        End Using
    End Sub
End Class
