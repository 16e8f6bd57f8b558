Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReplicaSyncControl
    Inherits System.Windows.Forms.UserControl

    'UserControl переопределяет метод Dispose для очистки списка компонентов.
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
        Me.pnl = New System.Windows.Forms.Panel()
        Me.linkSaveLog = New System.Windows.Forms.LinkLabel()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblErrorSync = New System.Windows.Forms.Label()
        Me.lblSuccessSync = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblTimeLeft = New System.Windows.Forms.Label()
        Me.lblTimePassed = New System.Windows.Forms.Label()
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.progress = New System.Windows.Forms.ProgressBar()
        Me.pnl.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl
        '
        Me.pnl.Controls.Add(Me.linkSaveLog)
        Me.pnl.Controls.Add(Me.txtLog)
        Me.pnl.Controls.Add(Me.Label8)
        Me.pnl.Controls.Add(Me.lblErrorSync)
        Me.pnl.Controls.Add(Me.lblSuccessSync)
        Me.pnl.Controls.Add(Me.Label6)
        Me.pnl.Controls.Add(Me.Label7)
        Me.pnl.Controls.Add(Me.lblTimeLeft)
        Me.pnl.Controls.Add(Me.lblTimePassed)
        Me.pnl.Controls.Add(Me.lblStartTime)
        Me.pnl.Controls.Add(Me.Label4)
        Me.pnl.Controls.Add(Me.Label3)
        Me.pnl.Controls.Add(Me.Label2)
        Me.pnl.Controls.Add(Me.GroupBox1)
        Me.pnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl.Location = New System.Drawing.Point(0, 0)
        Me.pnl.Margin = New System.Windows.Forms.Padding(2)
        Me.pnl.Name = "pnl"
        Me.pnl.Size = New System.Drawing.Size(502, 335)
        Me.pnl.TabIndex = 0
        '
        'linkSaveLog
        '
        Me.linkSaveLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkSaveLog.AutoSize = True
        Me.linkSaveLog.Location = New System.Drawing.Point(401, 162)
        Me.linkSaveLog.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.linkSaveLog.Name = "linkSaveLog"
        Me.linkSaveLog.Size = New System.Drawing.Size(89, 13)
        Me.linkSaveLog.TabIndex = 14
        Me.linkSaveLog.TabStop = True
        Me.linkSaveLog.Text = "Сохранить лог..."
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.BackColor = System.Drawing.Color.White
        Me.txtLog.Location = New System.Drawing.Point(16, 37)
        Me.txtLog.Margin = New System.Windows.Forms.Padding(2)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(468, 110)
        Me.txtLog.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(16, 19)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Синхронизация"
        '
        'lblErrorSync
        '
        Me.lblErrorSync.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblErrorSync.AutoSize = True
        Me.lblErrorSync.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblErrorSync.Location = New System.Drawing.Point(359, 189)
        Me.lblErrorSync.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblErrorSync.Name = "lblErrorSync"
        Me.lblErrorSync.Size = New System.Drawing.Size(19, 13)
        Me.lblErrorSync.TabIndex = 11
        Me.lblErrorSync.Text = "23"
        '
        'lblSuccessSync
        '
        Me.lblSuccessSync.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSuccessSync.AutoSize = True
        Me.lblSuccessSync.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSuccessSync.Location = New System.Drawing.Point(359, 162)
        Me.lblSuccessSync.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSuccessSync.Name = "lblSuccessSync"
        Me.lblSuccessSync.Size = New System.Drawing.Size(40, 13)
        Me.lblSuccessSync.TabIndex = 10
        Me.lblSuccessSync.Text = "12 331"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(185, 189)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(173, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Конфликтов при синхронизации:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(185, 162)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(154, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Успешно синхронизировано:"
        '
        'lblTimeLeft
        '
        Me.lblTimeLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTimeLeft.AutoSize = True
        Me.lblTimeLeft.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTimeLeft.Location = New System.Drawing.Point(118, 216)
        Me.lblTimeLeft.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTimeLeft.Name = "lblTimeLeft"
        Me.lblTimeLeft.Size = New System.Drawing.Size(49, 13)
        Me.lblTimeLeft.TabIndex = 6
        Me.lblTimeLeft.Text = "00:03:51"
        '
        'lblTimePassed
        '
        Me.lblTimePassed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTimePassed.AutoSize = True
        Me.lblTimePassed.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTimePassed.Location = New System.Drawing.Point(118, 189)
        Me.lblTimePassed.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTimePassed.Name = "lblTimePassed"
        Me.lblTimePassed.Size = New System.Drawing.Size(49, 13)
        Me.lblTimePassed.TabIndex = 5
        Me.lblTimePassed.Text = "00:00:31"
        '
        'lblStartTime
        '
        Me.lblStartTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStartTime.Location = New System.Drawing.Point(118, 162)
        Me.lblStartTime.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.Size = New System.Drawing.Size(49, 13)
        Me.lblStartTime.TabIndex = 4
        Me.lblStartTime.Text = "16:47:53"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(16, 216)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(105, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Времени осталось:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(16, 189)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Времени прошло:"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(16, 162)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Время начала:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblPercent)
        Me.GroupBox1.Controls.Add(Me.lblStatus)
        Me.GroupBox1.Controls.Add(Me.progress)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(19, 247)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(465, 79)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Синхронизация с базой"
        '
        'lblPercent
        '
        Me.lblPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Location = New System.Drawing.Point(429, 25)
        Me.lblPercent.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(21, 13)
        Me.lblPercent.TabIndex = 2
        Me.lblPercent.Text = "0%"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStatus.Location = New System.Drawing.Point(10, 25)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(112, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Идет синхронизация"
        '
        'progress
        '
        Me.progress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.progress.Location = New System.Drawing.Point(9, 45)
        Me.progress.Margin = New System.Windows.Forms.Padding(2)
        Me.progress.Name = "progress"
        Me.progress.Size = New System.Drawing.Size(447, 24)
        Me.progress.TabIndex = 0
        '
        'StepSyncReplica
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnl)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "StepSyncReplica"
        Me.Size = New System.Drawing.Size(502, 335)
        Me.pnl.ResumeLayout(False)
        Me.pnl.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnl As Panel
    Friend WithEvents lblTimePassed As Label
    Friend WithEvents lblStartTime As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblStatus As Label
    Friend WithEvents progress As ProgressBar
    Friend WithEvents lblTimeLeft As Label
    Friend WithEvents lblPercent As Label
    Friend WithEvents lblErrorSync As Label
    Friend WithEvents lblSuccessSync As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents linkSaveLog As LinkLabel
    Friend WithEvents txtLog As TextBox
    Friend WithEvents Label8 As Label
End Class
End Namespace
