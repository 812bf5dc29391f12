Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports System.Windows.Forms

Namespace XceedEx
Public Class SelectedSummaryRow
    Inherits ValueRow

    Private ReadOnly c_Grid As GridControl
    Private ReadOnly c_Fields() As String
    ''' <summary>
    ''' The constructor inserts the row into the grid's footer and hooks the grid's event, so the
    ''' new instance needs no variable to be kept.
    ''' </summary>
    Public Shared Sub AddRow(ByVal grid As GridControl, ByVal fields As String)
        Dim newrow As New SelectedSummaryRow(grid, fields)
    End Sub
    ''' <summary>
    ''' fields is a comma-separated list of field names, and only those cells stay visible. Split
    ''' does not trim, so "Qty, Sum" would look for a field named " Sum".
    ''' </summary>
    Public Sub New(ByVal grid As GridControl, ByVal fields As String)
        MyBase.CanBeCurrent = False
        MyBase.CanBeSelected = False
        MyBase.ForeColor = Color.White
        MyBase.Visible = False
        MyBase.BackColor = Color.SteelBlue
        MyBase.MinHeight = 21
        MyBase.VerticalAlignment = VerticalAlignment.Center
        c_Grid = grid
        ' The timer's ticks come on the grid's thread, where the row may be changed.
        c_selectionhandler.SynchronizingObject = grid
        ' Index 0 places the row above any other fixed footer rows.
        c_Grid.FixedFooterRows.Insert(0, Me)
        c_Fields = Split(fields, ",")
        For Each c As ValueCell In MyBase.Cells
            If Not c_Fields.Contains(c.FieldName) Then
                c.Visible = False
            End If
        Next


        ' Handle Row Selection Change
        AddHandler c_Grid.SelectedRowsChanged, AddressOf SelectedChanged
    End Sub

    ''' <summary>
    ''' A 300 ms timer that postpones the totals until the selection stops changing.
    ''' </summary>
    Private WithEvents c_selectionhandler As New Timers.Timer(300)
    Private c_lastchange As Date = Now

    ''' <summary>
    ''' Each change stamps the time and hides the row. The timer is started only if it is not
    ''' already running.
    ''' </summary>
    Private Sub SelectedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        c_lastchange = Now
        If Not c_selectionhandler.Enabled Then
            c_selectionhandler.Start()
            MyBase.Visible = False
        End If
    End Sub

    Private Sub c_selectionhandler_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles c_selectionhandler.Elapsed
        ' Dividing ticks by 10000 gives milliseconds. With a change at 0 and a tick at 300 ms, 300
        ' > 100, so the totals are computed; otherwise the timer keeps running until a quiet tick.
        If ((Now.Ticks - c_lastchange.Ticks) / 10000) > 100 Then
            c_selectionhandler.Stop()

            If c_Grid Is Nothing OrElse c_Grid.IsDisposed Then Return

            ' Totals appear only for two or more selected rows. Otherwise the row stays hidden.
            If c_Grid.SelectedRows.Count > 1 Then

                Dim r As Integer
                Dim c As Integer
                Dim total(c_Fields.Length - 1) As Double
                For r = 0 To c_Grid.SelectedRows.Count - 1
                    For c = 0 To c_Fields.Length - 1
                        ' Rows that are not DataRows, and cells whose values are missing or not
                        ' numeric, are skipped and add nothing to the total.
                        Try
                            If TypeOf c_Grid.SelectedRows.Item(r) Is Xceed.Grid.DataRow Then
                                total(c) += CType(c_Grid.SelectedRows.Item(r), Xceed.Grid.DataRow).Cells.Item(c_Fields(c)).Value
                            End If
                        Catch ex As Exception

                        End Try


                    Next
                Next

                For c = 0 To c_Fields.Length - 1
                    MyBase.Cells.Item(c_Fields(c)).Value = total(c)
                Next
                MyBase.Visible = True
            End If

        End If

    End Sub


End Class
End Namespace
