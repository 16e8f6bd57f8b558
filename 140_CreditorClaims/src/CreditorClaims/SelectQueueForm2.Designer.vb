Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectQueueForm2
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                RemoveHandler cmbRegistryType.SelectedIndexChanged, AddressOf Me.cmbRegistryType_SelectedIndexChanged
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ' ПРИМЕЧАНИЕ: следующая процедура является обязательной для конструктора форм Windows Forms
    ' Для ее изменения используйте конструктор форм Windows Form.  
    ' Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbFirstQueue = New System.Windows.Forms.RadioButton()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.rbSecondQueue = New System.Windows.Forms.RadioButton()
        Me.rbThirdQueuePawn = New System.Windows.Forms.RadioButton()
        Me.lblThirdQueue = New System.Windows.Forms.Label()
        Me.rbThirdQueueUnPawn = New System.Windows.Forms.RadioButton()
        Me.rbThirdQueuePenalty = New System.Windows.Forms.RadioButton()
        Me.rbFourthQueuePenalty = New System.Windows.Forms.RadioButton()
        Me.rbFourthQueueUnPawn = New System.Windows.Forms.RadioButton()
        Me.lblFourthQueue = New System.Windows.Forms.Label()
        Me.rbFourthQueuePawn = New System.Windows.Forms.RadioButton()
        Me.pnlFourthQueue = New System.Windows.Forms.Panel()
        Me.cmbRegistryType = New System.Windows.Forms.ComboBox()
        Me.pnlFourthQueue.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Enabled = False
        Me.btnOk.Location = New System.Drawing.Point(16, 312)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(122, 312)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rbFirstQueue
        '
        Me.rbFirstQueue.AutoSize = True
        Me.rbFirstQueue.Location = New System.Drawing.Point(12, 46)
        Me.rbFirstQueue.Name = "rbFirstQueue"
        Me.rbFirstQueue.Size = New System.Drawing.Size(108, 17)
        Me.rbFirstQueue.TabIndex = 3
        Me.rbFirstQueue.TabStop = True
        Me.rbFirstQueue.Tag = "11"
        Me.rbFirstQueue.Text = "Первая очередь"
        Me.rbFirstQueue.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(9, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(216, 27)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Text = "Выберите очередь, в которую хотите перенести черновики требований:"
        '
        'rbSecondQueue
        '
        Me.rbSecondQueue.AutoSize = True
        Me.rbSecondQueue.Location = New System.Drawing.Point(12, 69)
        Me.rbSecondQueue.Name = "rbSecondQueue"
        Me.rbSecondQueue.Size = New System.Drawing.Size(107, 17)
        Me.rbSecondQueue.TabIndex = 5
        Me.rbSecondQueue.TabStop = True
        Me.rbSecondQueue.Tag = "21"
        Me.rbSecondQueue.Text = "Вторая очередь"
        Me.rbSecondQueue.UseVisualStyleBackColor = True
        '
        'rbThirdQueuePawn
        '
        Me.rbThirdQueuePawn.AutoSize = True
        Me.rbThirdQueuePawn.Location = New System.Drawing.Point(34, 115)
        Me.rbThirdQueuePawn.Name = "rbThirdQueuePawn"
        Me.rbThirdQueuePawn.Size = New System.Drawing.Size(143, 17)
        Me.rbThirdQueuePawn.TabIndex = 6
        Me.rbThirdQueuePawn.TabStop = True
        Me.rbThirdQueuePawn.Tag = "31"
        Me.rbThirdQueuePawn.Text = "Обеспеченные залогом"
        Me.rbThirdQueuePawn.UseVisualStyleBackColor = True
        '
        'lblThirdQueue
        '
        Me.lblThirdQueue.AutoSize = True
        Me.lblThirdQueue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblThirdQueue.Location = New System.Drawing.Point(12, 95)
        Me.lblThirdQueue.Name = "lblThirdQueue"
        Me.lblThirdQueue.Size = New System.Drawing.Size(101, 13)
        Me.lblThirdQueue.TabIndex = 7
        Me.lblThirdQueue.Text = "Третья очередь"
        '
        'rbThirdQueueUnPawn
        '
        Me.rbThirdQueueUnPawn.AutoSize = True
        Me.rbThirdQueueUnPawn.Location = New System.Drawing.Point(34, 138)
        Me.rbThirdQueueUnPawn.Name = "rbThirdQueueUnPawn"
        Me.rbThirdQueueUnPawn.Size = New System.Drawing.Size(157, 17)
        Me.rbThirdQueueUnPawn.TabIndex = 8
        Me.rbThirdQueueUnPawn.TabStop = True
        Me.rbThirdQueueUnPawn.Tag = "32"
        Me.rbThirdQueueUnPawn.Text = "Не обеспеченные залогом"
        Me.rbThirdQueueUnPawn.UseVisualStyleBackColor = True
        '
        'rbThirdQueuePenalty
        '
        Me.rbThirdQueuePenalty.AutoSize = True
        Me.rbThirdQueuePenalty.Location = New System.Drawing.Point(34, 161)
        Me.rbThirdQueuePenalty.Name = "rbThirdQueuePenalty"
        Me.rbThirdQueuePenalty.Size = New System.Drawing.Size(125, 17)
        Me.rbThirdQueuePenalty.TabIndex = 9
        Me.rbThirdQueuePenalty.TabStop = True
        Me.rbThirdQueuePenalty.Tag = "34"
        Me.rbThirdQueuePenalty.Text = "Штрафные санкции"
        Me.rbThirdQueuePenalty.UseVisualStyleBackColor = True
        '
        'rbFourthQueuePenalty
        '
        Me.rbFourthQueuePenalty.AutoSize = True
        Me.rbFourthQueuePenalty.Location = New System.Drawing.Point(25, 69)
        Me.rbFourthQueuePenalty.Name = "rbFourthQueuePenalty"
        Me.rbFourthQueuePenalty.Size = New System.Drawing.Size(125, 17)
        Me.rbFourthQueuePenalty.TabIndex = 13
        Me.rbFourthQueuePenalty.TabStop = True
        Me.rbFourthQueuePenalty.Tag = "44"
        Me.rbFourthQueuePenalty.Text = "Штрафные санкции"
        Me.rbFourthQueuePenalty.UseVisualStyleBackColor = True
        '
        'rbFourthQueueUnPawn
        '
        Me.rbFourthQueueUnPawn.AutoSize = True
        Me.rbFourthQueueUnPawn.Location = New System.Drawing.Point(25, 46)
        Me.rbFourthQueueUnPawn.Name = "rbFourthQueueUnPawn"
        Me.rbFourthQueueUnPawn.Size = New System.Drawing.Size(157, 17)
        Me.rbFourthQueueUnPawn.TabIndex = 12
        Me.rbFourthQueueUnPawn.TabStop = True
        Me.rbFourthQueueUnPawn.Tag = "42"
        Me.rbFourthQueueUnPawn.Text = "Не обеспеченные залогом"
        Me.rbFourthQueueUnPawn.UseVisualStyleBackColor = True
        '
        'lblFourthQueue
        '
        Me.lblFourthQueue.AutoSize = True
        Me.lblFourthQueue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblFourthQueue.Location = New System.Drawing.Point(3, 3)
        Me.lblFourthQueue.Name = "lblFourthQueue"
        Me.lblFourthQueue.Size = New System.Drawing.Size(122, 13)
        Me.lblFourthQueue.TabIndex = 11
        Me.lblFourthQueue.Text = "Четвёртая очередь"
        '
        'rbFourthQueuePawn
        '
        Me.rbFourthQueuePawn.AutoSize = True
        Me.rbFourthQueuePawn.Location = New System.Drawing.Point(25, 23)
        Me.rbFourthQueuePawn.Name = "rbFourthQueuePawn"
        Me.rbFourthQueuePawn.Size = New System.Drawing.Size(143, 17)
        Me.rbFourthQueuePawn.TabIndex = 10
        Me.rbFourthQueuePawn.TabStop = True
        Me.rbFourthQueuePawn.Tag = "41"
        Me.rbFourthQueuePawn.Text = "Обеспеченные залогом"
        Me.rbFourthQueuePawn.UseVisualStyleBackColor = True
        '
        'pnlFourthQueue
        '
        Me.pnlFourthQueue.Controls.Add(Me.lblFourthQueue)
        Me.pnlFourthQueue.Controls.Add(Me.rbFourthQueuePenalty)
        Me.pnlFourthQueue.Controls.Add(Me.rbFourthQueuePawn)
        Me.pnlFourthQueue.Controls.Add(Me.rbFourthQueueUnPawn)
        Me.pnlFourthQueue.Location = New System.Drawing.Point(9, 182)
        Me.pnlFourthQueue.Name = "pnlFourthQueue"
        Me.pnlFourthQueue.Size = New System.Drawing.Size(216, 92)
        Me.pnlFourthQueue.TabIndex = 14
        '
        'cmbRegistryType
        '
        Me.cmbRegistryType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegistryType.FormattingEnabled = True
        Me.cmbRegistryType.Items.AddRange(New Object() {"В реестр требований кредиторов", "За реестр", "Перед ликвидационной квотой"})
        Me.cmbRegistryType.Location = New System.Drawing.Point(16, 280)
        Me.cmbRegistryType.Name = "cmbRegistryType"
        Me.cmbRegistryType.Size = New System.Drawing.Size(202, 21)
        Me.cmbRegistryType.TabIndex = 16
        '
        'FormSelectQueueForMovingClaim
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(232, 348)
        Me.Controls.Add(Me.cmbRegistryType)
        Me.Controls.Add(Me.pnlFourthQueue)
        Me.Controls.Add(Me.rbThirdQueuePenalty)
        Me.Controls.Add(Me.rbThirdQueueUnPawn)
        Me.Controls.Add(Me.lblThirdQueue)
        Me.Controls.Add(Me.rbThirdQueuePawn)
        Me.Controls.Add(Me.rbSecondQueue)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.rbFirstQueue)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectQueueForMovingClaim"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Перенос черновиков требований"
        Me.pnlFourthQueue.ResumeLayout(False)
        Me.pnlFourthQueue.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents tipValidation As ToolTip
    Friend WithEvents rbFirstQueue As RadioButton
    Friend WithEvents lblInfo As Label
    Friend WithEvents rbSecondQueue As RadioButton
    Friend WithEvents rbThirdQueuePawn As RadioButton
    Friend WithEvents lblThirdQueue As Label
    Friend WithEvents rbThirdQueueUnPawn As RadioButton
    Friend WithEvents rbThirdQueuePenalty As RadioButton
    Friend WithEvents rbFourthQueuePenalty As RadioButton
    Friend WithEvents rbFourthQueueUnPawn As RadioButton
    Friend WithEvents lblFourthQueue As Label
    Friend WithEvents rbFourthQueuePawn As RadioButton
    Friend WithEvents pnlFourthQueue As Panel
    Friend WithEvents cmbRegistryType As ComboBox
End Class
End Namespace
