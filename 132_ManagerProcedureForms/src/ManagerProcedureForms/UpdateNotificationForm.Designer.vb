Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateNotificationForm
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
        Me.lblMessageText = New System.Windows.Forms.Label()
        Me.linkRunUpdate = New System.Windows.Forms.LinkLabel()
        Me.linkClose = New System.Windows.Forms.LinkLabel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMessageText
        '
        Me.lblMessageText.AutoSize = True
        Me.lblMessageText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessageText.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMessageText.Location = New System.Drawing.Point(5, 5)
        Me.lblMessageText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMessageText.Name = "lblMessageText"
        Me.lblMessageText.Size = New System.Drawing.Size(308, 26)
        Me.lblMessageText.TabIndex = 0
        Me.lblMessageText.Text = "Вам доступно обновление до версии 3.12.0.1"
        Me.lblMessageText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkRunUpdate
        '
        Me.linkRunUpdate.AutoSize = True
        Me.linkRunUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkRunUpdate.Location = New System.Drawing.Point(0, 5)
        Me.linkRunUpdate.Margin = New System.Windows.Forms.Padding(0)
        Me.linkRunUpdate.MinimumSize = New System.Drawing.Size(57, 13)
        Me.linkRunUpdate.Name = "linkRunUpdate"
        Me.linkRunUpdate.Size = New System.Drawing.Size(102, 13)
        Me.linkRunUpdate.TabIndex = 1
        Me.linkRunUpdate.TabStop = True
        Me.linkRunUpdate.Text = "Обновить"
        Me.linkRunUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkClose
        '
        Me.linkClose.AutoSize = True
        Me.linkClose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkClose.Location = New System.Drawing.Point(204, 5)
        Me.linkClose.Margin = New System.Windows.Forms.Padding(0)
        Me.linkClose.Name = "linkClose"
        Me.linkClose.Size = New System.Drawing.Size(104, 13)
        Me.linkClose.TabIndex = 2
        Me.linkClose.TabStop = True
        Me.linkClose.Text = "Закрыть"
        Me.linkClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblMessageText, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.Padding = New System.Windows.Forms.Padding(5)
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(318, 59)
        Me.tlpMain.TabIndex = 4
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 3
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlpBottom.Controls.Add(Me.linkRunUpdate, 0, 0)
        Me.tlpBottom.Controls.Add(Me.linkClose, 2, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(5, 31)
        Me.tlpBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.Size = New System.Drawing.Size(308, 23)
        Me.tlpBottom.TabIndex = 0
        '
        'FormUpdateNotification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(318, 59)
        Me.ControlBox = False
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormUpdateNotification"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Доступно обновление"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMessageText As System.Windows.Forms.Label
    Friend WithEvents linkRunUpdate As System.Windows.Forms.LinkLabel
    Friend WithEvents linkClose As System.Windows.Forms.LinkLabel
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpBottom As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
