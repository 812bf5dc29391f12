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
        Me.grdTasks = New Xceed.Grid.GridControl()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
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
        'grdTasks
        '
        Me.grdTasks.Columns.Add(Me.tskID)
        Me.grdTasks.Columns.Add(Me.tskSubject)
        Me.grdTasks.Columns.Add(Me.tskAuthor)
        Me.grdTasks.Columns.Add(Me.tskWorker)
        Me.grdTasks.DataRowTemplate = Me.dataRowTemplate1
        Me.grdTasks.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.grdTasks.Location = New System.Drawing.Point(12, 12)
        Me.grdTasks.Name = "grdTasks"
        Me.grdTasks.Size = New System.Drawing.Size(537, 395)
        Me.grdTasks.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(393, 419)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(474, 419)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmTaskAddReply
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(561, 454)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grdTasks)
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
    Friend WithEvents grdTasks As Xceed.Grid.GridControl
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
