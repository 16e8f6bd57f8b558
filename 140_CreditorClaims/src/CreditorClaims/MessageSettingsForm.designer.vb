Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageSettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageSettingsForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.cbCheckAction = New System.Windows.Forms.CheckBox()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.nudDays = New System.Windows.Forms.NumericUpDown()
        Me.lblDays2 = New System.Windows.Forms.Label()
        Me.cbPerDay = New System.Windows.Forms.CheckBox()
        Me.cbCheckAMANews = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        CType(Me.nudDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 124)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(452, 36)
        Me.Panel1.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(354, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(254, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "ОК"
        '
        'cbCheckAction
        '
        Me.cbCheckAction.AutoSize = True
        Me.cbCheckAction.Location = New System.Drawing.Point(12, 17)
        Me.cbCheckAction.Name = "cbCheckAction"
        Me.cbCheckAction.Size = New System.Drawing.Size(235, 17)
        Me.cbCheckAction.TabIndex = 0
        Me.cbCheckAction.Text = "Получать уведомления по мероприятиям"
        Me.cbCheckAction.UseVisualStyleBackColor = True
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.Location = New System.Drawing.Point(11, 42)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(238, 13)
        Me.lblDays.TabIndex = 5
        Me.lblDays.Text = "Уведомлять о наступлении срока события за"
        '
        'nudDays
        '
        Me.nudDays.Location = New System.Drawing.Point(248, 40)
        Me.nudDays.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDays.Name = "nudDays"
        Me.nudDays.Size = New System.Drawing.Size(56, 21)
        Me.nudDays.TabIndex = 1
        Me.nudDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudDays.Value = New Decimal(New Integer() {365, 0, 0, 0})
        '
        'lblDays2
        '
        Me.lblDays2.AutoSize = True
        Me.lblDays2.Location = New System.Drawing.Point(310, 42)
        Me.lblDays2.Name = "lblDays2"
        Me.lblDays2.Size = New System.Drawing.Size(24, 13)
        Me.lblDays2.TabIndex = 10
        Me.lblDays2.Text = "дн."
        '
        'cbPerDay
        '
        Me.cbPerDay.AutoSize = True
        Me.cbPerDay.Location = New System.Drawing.Point(12, 72)
        Me.cbPerDay.Name = "cbPerDay"
        Me.cbPerDay.Size = New System.Drawing.Size(292, 17)
        Me.cbPerDay.TabIndex = 11
        Me.cbPerDay.Text = "Уведомлять за день до наступления срока события"
        Me.cbPerDay.UseVisualStyleBackColor = True
        '
        'cbCheckAMANews
        '
        Me.cbCheckAMANews.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbCheckAMANews.AutoSize = True
        Me.cbCheckAMANews.Location = New System.Drawing.Point(12, 104)
        Me.cbCheckAMANews.Name = "cbCheckAMANews"
        Me.cbCheckAMANews.Size = New System.Drawing.Size(180, 17)
        Me.cbCheckAMANews.TabIndex = 13
        Me.cbCheckAMANews.Text = "Получать новости о продукте"
        Me.cbCheckAMANews.UseVisualStyleBackColor = True
        '
        'FormMessageSettings
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(452, 160)
        Me.Controls.Add(Me.cbCheckAMANews)
        Me.Controls.Add(Me.cbPerDay)
        Me.Controls.Add(Me.lblDays2)
        Me.Controls.Add(Me.nudDays)
        Me.Controls.Add(Me.lblDays)
        Me.Controls.Add(Me.cbCheckAction)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMessageSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройки уведомлений"
        Me.Panel1.ResumeLayout(False)
        CType(Me.nudDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents cbCheckAction As System.Windows.Forms.CheckBox
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents nudDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDays2 As System.Windows.Forms.Label
    Friend WithEvents cbPerDay As System.Windows.Forms.CheckBox
    Friend WithEvents cbCheckAMANews As System.Windows.Forms.CheckBox
End Class
End Namespace
