' A clickable row that shows a bold title above a smaller italic description, with a rounded
' highlight while the mouse is over it. Mouse enter and leave flip c_Hovered and repaint, and a
' click raises Clicked with ID. Paint measures both texts and resizes the control to fit them, so
' the height follows the text.
Imports System.Drawing.Drawing2D
Public Class ctrlVariation

    Public Event Clicked(num As Integer)

    Private c_Title As String = "Заголовок варианта"
    Private c_Desc As String = "Дополнительное описание"

    Private c_Hovered As Boolean = False
    ''' <summary>
    ''' True while Paint runs. Paint sets Height, which raises Resize, and Resize skips its Refresh
    ''' during that time so that painting does not restart itself.
    ''' </summary>
    Private c_BlockUpdate As Boolean = False
    Private c_ID As Integer = 1

#Region "Свойства"
    Public Property ID() As Integer
        Get
            Return c_ID
        End Get
        Set(ByVal num As Integer)
            c_ID = num
        End Set
    End Property

    Public Property Title() As String
        Get
            Return c_Title
        End Get
        Set(ByVal value As String)
            c_Title = value
            Call RedrawButton()
        End Set
    End Property
    Public Property Description() As String
        Get
            Return c_Desc
        End Get
        Set(ByVal value As String)
            c_Desc = value
            Call RedrawButton()
        End Set
    End Property
#End Region

#Region "События"
    Private Sub ctrlVariation_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        RaiseEvent Clicked(c_ID)
    End Sub

    Private Sub ctrlVariation_MouseEnter(sender As System.Object, e As System.EventArgs) Handles Me.MouseEnter
        c_Hovered = True
        Me.Refresh()
    End Sub

    Private Sub ctrlVariation_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave
        c_Hovered = False
        Me.Refresh()
    End Sub
#End Region

#Region "Функции перерисовки"
    Private Sub RedrawButton()
        Me.Refresh()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub ctrlVariation_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        c_BlockUpdate = True
        If c_Hovered Then
            Call DrawBaloon(1, Me, e.Graphics, Pens.Gray, Color.White)
        End If


        Dim mainFont As Font = New Font(Me.Font, FontStyle.Bold)
        Dim descFont As Font = New Font("Segoe UI", 7, FontStyle.Italic, GraphicsUnit.Point, CType(0, Byte))
        '### Дополнительные расчеты
        Dim mrectTitle As SizeF = e.Graphics.MeasureString(c_Title, mainFont, New Size(Me.Size.Width - 26, 100))
        Dim mrectDesc As SizeF = e.Graphics.MeasureString(c_Desc, descFont, New Size(Me.Size.Width - 26, 100))
        Dim stringFormat As StringFormat = New StringFormat()
        stringFormat.Trimming = StringTrimming.EllipsisWord
        With e.Graphics
            Using arrow As Image = My.Resources.arrow
                .DrawImage(arrow, 6, 8)
            End Using
            .DrawString(c_Title, mainFont, Brushes.Black, New Rectangle(24, 8, Me.Width - 26, mrectTitle.Height), stringFormat)
            .DrawString(c_Desc, descFont, Brushes.DimGray, New RectangleF(25, 12 + mrectTitle.Height, Me.Width - 26, mrectDesc.Height), stringFormat)
        End With
        ' The height is 15 pixels of padding plus both text heights, with a 4-pixel gap added only
        ' when there is a description.
        Me.Height = 8 + IIf(c_Desc = "", 0, 4) + mrectTitle.Height + mrectDesc.Height + 7
        mainFont.Dispose()
        descFont.Dispose()
        stringFormat.Dispose()
        c_BlockUpdate = False
    End Sub
    Private Sub ctrlVariation_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If c_BlockUpdate = True Then Exit Sub
        Me.Refresh()
    End Sub

#End Region

End Class
