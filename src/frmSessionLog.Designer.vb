<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSessionLog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstLog = New System.Windows.Forms.ListView()
        Me.colTime = New System.Windows.Forms.ColumnHeader()
        Me.colText = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lstLog
        '
        Me.lstLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTime, Me.colText})
        Me.lstLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstLog.FullRowSelect = True
        Me.lstLog.Name = "lstLog"
        Me.lstLog.TabIndex = 0
        Me.lstLog.View = System.Windows.Forms.View.Details
        '
        'colTime
        '
        Me.colTime.Text = "Время"
        Me.colTime.Width = 60
        '
        'colText
        '
        Me.colText.Text = "Сообщение"
        Me.colText.Width = 600
        '
        'frmSessionLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 300)
        Me.Controls.Add(Me.lstLog)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Name = "frmSessionLog"
        Me.Text = "Сессия"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstLog As System.Windows.Forms.ListView
    Friend WithEvents colTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents colText As System.Windows.Forms.ColumnHeader
End Class
