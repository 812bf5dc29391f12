Imports soldaro.services

Public Class DesktopTests
    ''' <summary>
    ''' Reads the message label of the error window, then closes it, so the window does not stay
    ''' open once the handler returns.
    ''' </summary>
    Private Shared Function DebugText(ByVal f As Form) As String
        Dim text = UiDriver.Find(Of Label)(f, "lblMessage").Text
        f.Close()
        Return text
    End Function

    ''' <summary>
    ''' Every file is 2048 bytes and starts with the same four bytes. Only when biff is True does it
    ''' also hold the text Biff8 at offset 1500, which is the difference IsExcell97 is expected to
    ''' tell apart. A random prefix keeps the files from colliding.
    ''' </summary>
    Private Shared Function Workbook(ByVal name As String, ByVal biff As Boolean) As String
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & name)
        Dim data(2047) As Byte
        data(0) = &HD0 : data(1) = &HCF : data(2) = &H11 : data(3) = &HE0
        If biff Then Text.Encoding.ASCII.GetBytes("Biff8").CopyTo(data, 1500)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    <Fact>
    Public Sub ExcelConversionThroughTheAutomationObject()
        Dim xls = Workbook(".xls", True)
        Assert.True(Excel.IsExcell97(xls))
        Assert.False(Excel.IsExcell97(Workbook(".xls", False)))
        Dim xlsx = Excel.ConvertToXlsx(xls)
        Assert.Equal(Path.ChangeExtension(xls, ".xlsx"), xlsx)
        Assert.True(File.Exists(xlsx))
        Dim dest = Path.ChangeExtension(xls, ".copy.xls")
        Assert.True(Excel.PrepareFile(xls, dest))
        Assert.True(File.Exists(dest))
        ' This file carries the marker too, yet it is expected to be refused under a .txt name.
        Assert.False(Excel.PrepareFile(Workbook(".txt", True)))
    End Sub

    <Fact>
    Public Sub UnreadableWorkbookShowsTheErrorAndFails()
        Dim bad = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xls")
        File.WriteAllText(bad, "not a workbook")
        Dim shown As New List(Of String)
        ' One handler for each failing call, since ConvertToXlsx and PrepareFile are each expected
        ' to open an error window. Only the first message is checked.
        Dim ui = New UiDriver().When(Of frmDebug)(Sub(f) shown.Add(DebugText(f))).When(Of frmDebug)(Sub(f) shown.Add(DebugText(f)))
        Assert.Equal("", Excel.ConvertToXlsx(bad))
        Assert.False(Excel.PrepareFile(bad))
        Assert.True(ui.Done)
        Assert.Contains("file format is not valid", shown(0))
    End Sub

    <Fact>
    Public Sub ChoiceDialogReturnsTheClickedRow()
        Dim rows As Integer = 0, caption = ""
        Dim ui = New UiDriver().When(Of MsgBoxExUI.frmMsgBoxEx)(
            Sub(f)
                caption = f.Text
                Dim vars = UiDriver.AllControls(f).OfType(Of ctrlVariation).ToList
                rows = vars.Count
                ' The first choice string is split at its first line break: the first line becomes
                ' the row's title and the rest becomes its description.
                Dim first = vars.Single(Function(v) v.ID = 1)
                Assert.Equal("Сохранить", first.Title)
                Assert.Equal("Записать" & vbCrLf & "на диск", first.Description)
                ' OnMouseClick is protected, so it is invoked by reflection on the third row to
                ' act as a user's click. The dialog then returns that row's ID, 3.
                GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(vars.Single(Function(v) v.ID = 3), {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            End Sub)
        Dim answer = MsgBoxExtended.MsgBoxEx("Документ изменён", "Что сделать?", Nothing, "Документ",
                                            "Сохранить" & vbCrLf & "Записать" & vbCrLf & "на диск", New String() {"Не сохранять", "Отмена"})
        Assert.True(ui.Done, String.Join(vbLf, ui.Errors))
        Assert.Equal(3, rows)
        Assert.Equal("Документ", caption)
        Assert.Equal(3, CInt(answer))
    End Sub

    <Fact>
    Public Sub TreeKeepsTheSelectionHighlighted()
        Dim tree As New TreeView
        Dim host As New Form
        host.Controls.Add(tree)
        host.Show()
        Dim a = tree.Nodes.Add("a"), b = tree.Nodes.Add("b")
        TreeViewEx.AttachHighlighter(tree)
        ' Invoking OnValidating stands in for the tree losing focus. The selected node must keep
        ' the system highlight, and a node left by a new selection gets the tree's own colours
        ' back.
        Dim validating = GetType(Control).GetMethod("OnValidating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        tree.SelectedNode = a
        validating.Invoke(tree, {New ComponentModel.CancelEventArgs})
        Assert.Equal(SystemColors.Highlight, a.BackColor)
        tree.SelectedNode = b
        Assert.Equal(tree.BackColor, a.BackColor)
        Assert.Equal(tree.ForeColor, a.ForeColor)
        host.Close()
    End Sub

    <Fact>
    Public Sub RaiseDebuggerShowsTheError()
        Dim shown As New List(Of String)
        Dim ui = New UiDriver().When(Of frmDebug)(Sub(f) shown.Add(DebugText(f)))
        mdlError.RaiseDebugger(New Exception("Прямой вызов"))
        Assert.True(ui.Done)
        Assert.Equal({"Прямой вызов"}, shown)
    End Sub

    <Fact>
    Public Sub ExceptionInAFormHandlerOpensTheErrorWindow()
        ' The test expects the exception thrown in the Paint handler to end in frmDebug rather
        ' than escape ShowDialog. This object is created first for that.
        Dim debugger As New classDebugger
        Dim shown As New List(Of String)
        Dim thrown = False
        Using host As New Form
            Dim ui = New UiDriver().When(Of frmDebug)(Sub(f)
                                                           shown.Add(DebugText(f))
                                                           host.Close()
                                                       End Sub)
            AddHandler host.Paint, Sub()
                                       ' The handler throws only once, because every repaint would
                                       ' throw again. The error window handler closes host so that
                                       ' ShowDialog returns.
                                       If thrown Then Exit Sub
                                       thrown = True
                                       Throw New InvalidOperationException("Ошибка в обработчике")
                                   End Sub
            host.ShowDialog()
        End Using
        Assert.Equal({"Ошибка в обработчике"}, shown)
    End Sub
End Class
