<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RemoteLoginControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RemoteLoginControl))
        Me.lnkSavedUser = New System.Windows.Forms.LinkLabel()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lnkAutoInsert = New System.Windows.Forms.LinkLabel()
        Me.picExpander = New System.Windows.Forms.PictureBox()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.chkSavePass = New System.Windows.Forms.CheckBox()
        Me.tmrResize = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picExpander, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lnkSavedUser
        '
        Me.lnkSavedUser.AutoSize = True
        Me.lnkSavedUser.BackColor = System.Drawing.Color.Transparent
        Me.lnkSavedUser.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkSavedUser.Location = New System.Drawing.Point(5, 48)
        Me.lnkSavedUser.Name = "lnkSavedUser"
        Me.lnkSavedUser.Size = New System.Drawing.Size(23, 20)
        Me.lnkSavedUser.TabIndex = 0
        Me.lnkSavedUser.TabStop = True
        Me.lnkSavedUser.Text = "sa"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(34, 50)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(100, 21)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(17, 85)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(20, 21)
        Me.TextBox1.TabIndex = 2
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTitle.Location = New System.Drawing.Point(5, 3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(190, 20)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "Компания Пример"
        '
        'lnkAutoInsert
        '
        Me.lnkAutoInsert.AutoSize = True
        Me.lnkAutoInsert.BackColor = System.Drawing.Color.Transparent
        Me.lnkAutoInsert.Location = New System.Drawing.Point(197, 7)
        Me.lnkAutoInsert.Name = "lnkAutoInsert"
        Me.lnkAutoInsert.Size = New System.Drawing.Size(32, 13)
        Me.lnkAutoInsert.TabIndex = 4
        Me.lnkAutoInsert.TabStop = True
        Me.lnkAutoInsert.Text = "Вход"
        '
        'picExpander
        '
        Me.picExpander.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picExpander.BackColor = System.Drawing.Color.Transparent
        Me.picExpander.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picExpander.Image = CType(resources.GetObject("picExpander.Image"), System.Drawing.Image)
        Me.picExpander.Location = New System.Drawing.Point(313, 6)
        Me.picExpander.Name = "picExpander"
        Me.picExpander.Size = New System.Drawing.Size(16, 16)
        Me.picExpander.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picExpander.TabIndex = 5
        Me.picExpander.TabStop = False
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.BackColor = System.Drawing.Color.Transparent
        Me.lblServer.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblServer.Location = New System.Drawing.Point(6, 31)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(132, 12)
        Me.lblServer.TabIndex = 6
        Me.lblServer.Text = "Сервер: server.example,1082"
        '
        'chkSavePass
        '
        Me.chkSavePass.AutoSize = True
        Me.chkSavePass.BackColor = System.Drawing.Color.Transparent
        Me.chkSavePass.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkSavePass.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.chkSavePass.Location = New System.Drawing.Point(186, 53)
        Me.chkSavePass.Name = "chkSavePass"
        Me.chkSavePass.Size = New System.Drawing.Size(102, 15)
        Me.chkSavePass.TabIndex = 7
        Me.chkSavePass.Text = "Сохранить пароль"
        Me.chkSavePass.UseVisualStyleBackColor = False
        '
        'tmrResize
        '
        Me.tmrResize.Interval = 10
        '
        'RemoteLoginControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkSavePass)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.picExpander)
        Me.Controls.Add(Me.lnkAutoInsert)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lnkSavedUser)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.txtPassword)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Name = "RemoteLoginControl"
        Me.Size = New System.Drawing.Size(336, 80)
        CType(Me.picExpander, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkSavedUser As System.Windows.Forms.LinkLabel
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lnkAutoInsert As System.Windows.Forms.LinkLabel
    Friend WithEvents picExpander As System.Windows.Forms.PictureBox
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents chkSavePass As System.Windows.Forms.CheckBox
    Friend WithEvents tmrResize As System.Windows.Forms.Timer

End Class
