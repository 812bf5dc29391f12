' Draws a filled and outlined rectangle with rounded corners of radius c_Radius over the whole
' area of control f. The polygon fill covers the body with its corners cut off, and the lines
' stroke the four straight edges. The pies and arcs then fill and stroke each corner.
Imports System.Drawing.Drawing2D
Module mdlBaloon
#Region "Функции отрисовки"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub DrawBaloon(c_Radius As Integer, f As Control, e As Graphics, p As Pen, b As Color)
        With e
            ' This setting stays on the caller's Graphics for everything drawn after it.
            .SmoothingMode = SmoothingMode.HighQuality
            Dim hBrush As SolidBrush = New SolidBrush(b)
            ' The right and bottom sides use Width - 1 and Height - 1 so that the outline stays
            ' inside the control.
            Dim MainPoly() As PointF = New PointF() {New PointF(c_Radius, 0), New PointF(f.Width - c_Radius - 1, 0), New PointF(f.Width - 1, c_Radius), New PointF(f.Width - 1, f.Height - 1 - c_Radius), New PointF(f.Width - c_Radius - 1, f.Height - 1), New PointF(c_Radius, f.Height - 1), New PointF(0, f.Height - 1 - c_Radius), New PointF(0, c_Radius)}
            .FillPolygon(hBrush, MainPoly)

            .DrawLine(p, c_Radius, 0, f.Width - c_Radius - 1, 0)
            .DrawLine(p, c_Radius, f.Height - 1, f.Width - c_Radius - 1, f.Height - 1)
            .DrawLine(p, 0, c_Radius, 0, f.Height - 1 - c_Radius)
            .DrawLine(p, f.Width - 1, c_Radius, f.Width - 1, f.Height - 1 - c_Radius)
            Dim r As Integer = c_Radius * 2
            .FillPie(hBrush, 0, 0, r, r, 180, 90)
            .FillPie(hBrush, f.Width - r - 1, 0, r, r, 0, -90)
            .FillPie(hBrush, f.Width - r - 1, f.Height - r - 1, r, r, 0, 90)
            .FillPie(hBrush, 0, f.Height - r - 1, r, r, 90, 90)
            .DrawArc(p, 0, 0, r, r, 180, 90)
            .DrawArc(p, f.Width - r - 1, 0, r, r, 0, -90)
            .DrawArc(p, f.Width - r - 1, f.Height - r - 1, r, r, 0, 90)
            .DrawArc(p, 0, f.Height - r - 1, r, r, 90, 90)
            hBrush.Dispose()
        End With
    End Sub
#End Region
End Module
