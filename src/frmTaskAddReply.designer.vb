<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskAddReply
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tskID = New Xceed.Grid.Column()
        Me.tskSubject = New Xceed.Grid.Column()
        Me.tskAuthor = New Xceed.Grid.Column()
        Me.tskWorker = New Xceed.Grid.Column()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.celldataRowTemplate1Column1 = New Xceed.Grid.DataCell()
        Me.celldataRowTemplate1Column11 = New Xceed.Grid.DataCell()
        Me.celldataRowTemplate1Column12 = New Xceed.Grid.DataCell()
        Me.celldataRowTemplate1Column13 = New Xceed.Grid.DataCell()
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow()
        Me.cellColumnManagerRow1Column1 = New Xceed.Grid.ColumnManagerCell()
        Me.cellColumnManagerRow1Column11 = New Xceed.Grid.ColumnManagerCell()
        Me.cellColumnManagerRow1Column12 = New Xceed.Grid.ColumnManagerCell()
        Me.cellColumnManagerRow1Column13 = New Xceed.Grid.ColumnManagerCell()
        Me.wrkLogin = New System.ComponentModel.BackgroundWorker()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tskID
        '
        CType(Me.tskID, Xceed.Grid.GridElement).Visible = False
        Me.tskID.VisibleIndex = 0
        Me.tskID.Width = 8
        Me.tskID.Initialize("tskID", GetType(String))
        '
        'tskSubject
        '
        Me.tskSubject.Title = "Тема"
        Me.tskSubject.VisibleIndex = 1
        Me.tskSubject.Width = 276
        Me.tskSubject.Initialize("tskSubject", GetType(String))
        '
        'tskAuthor
        '
        Me.tskAuthor.Title = "Автор"
        Me.tskAuthor.VisibleIndex = 2
        Me.tskAuthor.Width = 107
        Me.tskAuthor.Initialize("tskAuthor", GetType(String))
        '
        'tskWorker
        '
        Me.tskWorker.Title = "Исполнитель"
        Me.tskWorker.VisibleIndex = 3
        Me.tskWorker.Width = 114
        Me.tskWorker.Initialize("tskWorker", GetType(String))
        '
        'dataRowTemplate1
        '
        CType(Me.dataRowTemplate1, Xceed.Grid.CellRow).Cells.Add(Me.celldataRowTemplate1Column1)
        CType(Me.dataRowTemplate1, Xceed.Grid.CellRow).Cells.Add(Me.celldataRowTemplate1Column11)
        CType(Me.dataRowTemplate1, Xceed.Grid.CellRow).Cells.Add(Me.celldataRowTemplate1Column12)
        CType(Me.dataRowTemplate1, Xceed.Grid.CellRow).Cells.Add(Me.celldataRowTemplate1Column13)
        '
        'celldataRowTemplate1Column1
        '
        Me.celldataRowTemplate1Column1.Initialize("tskID")
        '
        'celldataRowTemplate1Column11
        '
        Me.celldataRowTemplate1Column11.Initialize("tskSubject")
        '
        'celldataRowTemplate1Column12
        '
        Me.celldataRowTemplate1Column12.Initialize("tskAuthor")
        '
        'celldataRowTemplate1Column13
        '
        Me.celldataRowTemplate1Column13.Initialize("tskWorker")
        '
        'ColumnManagerRow1
        '
        CType(Me.ColumnManagerRow1, Xceed.Grid.CellRow).Cells.Add(Me.cellColumnManagerRow1Column1)
        CType(Me.ColumnManagerRow1, Xceed.Grid.CellRow).Cells.Add(Me.cellColumnManagerRow1Column11)
        CType(Me.ColumnManagerRow1, Xceed.Grid.CellRow).Cells.Add(Me.cellColumnManagerRow1Column12)
        CType(Me.ColumnManagerRow1, Xceed.Grid.CellRow).Cells.Add(Me.cellColumnManagerRow1Column13)
        '
        'cellColumnManagerRow1Column1
        '
        Me.cellColumnManagerRow1Column1.Initialize("tskID")
        '
        'cellColumnManagerRow1Column11
        '
        Me.cellColumnManagerRow1Column11.Initialize("tskSubject")
        '
        'cellColumnManagerRow1Column12
        '
        Me.cellColumnManagerRow1Column12.Initialize("tskAuthor")
        '
        'cellColumnManagerRow1Column13
        '
        Me.cellColumnManagerRow1Column13.Initialize("tskWorker")
        '
        'wrkLogin
        '
        '
        'frmTaskAddReply
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(561, 454)
        Me.ControlBox = False
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTaskAddReply"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Добавить вложение к задаче..."
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tskID As Xceed.Grid.Column
    Friend WithEvents tskSubject As Xceed.Grid.Column
    Friend WithEvents tskAuthor As Xceed.Grid.Column
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents celldataRowTemplate1Column1 As Xceed.Grid.DataCell
    Friend WithEvents celldataRowTemplate1Column11 As Xceed.Grid.DataCell
    Friend WithEvents celldataRowTemplate1Column12 As Xceed.Grid.DataCell
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents cellColumnManagerRow1Column1 As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow1Column11 As Xceed.Grid.ColumnManagerCell
    Friend WithEvents cellColumnManagerRow1Column12 As Xceed.Grid.ColumnManagerCell
    Friend WithEvents wrkLogin As System.ComponentModel.BackgroundWorker
    Friend WithEvents tskWorker As Xceed.Grid.Column
    Friend WithEvents celldataRowTemplate1Column13 As Xceed.Grid.DataCell
    Friend WithEvents cellColumnManagerRow1Column13 As Xceed.Grid.ColumnManagerCell
End Class
