Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebtorCardsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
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
        Me.btnBlockCard = New System.Windows.Forms.Button()
        Me.btnChangeCardData = New System.Windows.Forms.Button()
        Me.btnDeleteCard = New System.Windows.Forms.Button()
        Me.btnAddDebtorCard = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnBankTransferCertificate = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CardGrid = New OBVEVO.UIBase.BaseXceedListControl()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnBlockCard
        '
        Me.btnBlockCard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBlockCard.Location = New System.Drawing.Point(320, 12)
        Me.btnBlockCard.Name = "btnBlockCard"
        Me.btnBlockCard.Size = New System.Drawing.Size(142, 24)
        Me.btnBlockCard.TabIndex = 3
        Me.btnBlockCard.Text = "Заблокировать карту"
        '
        'btnChangeCardData
        '
        Me.btnChangeCardData.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChangeCardData.Location = New System.Drawing.Point(188, 12)
        Me.btnChangeCardData.Name = "btnChangeCardData"
        Me.btnChangeCardData.Size = New System.Drawing.Size(126, 24)
        Me.btnChangeCardData.TabIndex = 2
        Me.btnChangeCardData.Text = "Изменить данные..."
        '
        'btnDeleteCard
        '
        Me.btnDeleteCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteCard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeleteCard.Location = New System.Drawing.Point(683, 12)
        Me.btnDeleteCard.Name = "btnDeleteCard"
        Me.btnDeleteCard.Size = New System.Drawing.Size(96, 24)
        Me.btnDeleteCard.TabIndex = 4
        Me.btnDeleteCard.Text = "Удалить карту"
        '
        'btnAddDebtorCard
        '
        Me.btnAddDebtorCard.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(63, Byte), Integer))
        Me.btnAddDebtorCard.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.btnAddDebtorCard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddDebtorCard.ForeColor = System.Drawing.SystemColors.Control
        Me.btnAddDebtorCard.Location = New System.Drawing.Point(9, 12)
        Me.btnAddDebtorCard.Name = "btnAddDebtorCard"
        Me.btnAddDebtorCard.Size = New System.Drawing.Size(173, 24)
        Me.btnAddDebtorCard.TabIndex = 1
        Me.btnAddDebtorCard.Text = "+ Добавить карту должника"
        Me.btnAddDebtorCard.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnBankTransferCertificate)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 374)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(794, 48)
        Me.Panel1.TabIndex = 223
        '
        'btnBankTransferCertificate
        '
        Me.btnBankTransferCertificate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBankTransferCertificate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBankTransferCertificate.Location = New System.Drawing.Point(12, 12)
        Me.btnBankTransferCertificate.Name = "btnBankTransferCertificate"
        Me.btnBankTransferCertificate.Size = New System.Drawing.Size(242, 24)
        Me.btnBankTransferCertificate.TabIndex = 5
        Me.btnBankTransferCertificate.Text = "Акт приёма-передачи банковских карт"
        Me.btnBankTransferCertificate.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(686, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(584, 12)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "ОК"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CardGrid)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(794, 326)
        Me.Panel2.TabIndex = 224
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnAddDebtorCard)
        Me.Panel3.Controls.Add(Me.btnDeleteCard)
        Me.Panel3.Controls.Add(Me.btnChangeCardData)
        Me.Panel3.Controls.Add(Me.btnBlockCard)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(794, 48)
        Me.Panel3.TabIndex = 225
        '
        'CardGrid
        '
        Me.CardGrid.BackColor = System.Drawing.Color.White
        Me.CardGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardGrid.Location = New System.Drawing.Point(0, 0)
        Me.CardGrid.Name = "CardGrid"
        Me.CardGrid.Padding = New System.Windows.Forms.Padding(12, 0, 0, 0)
        Me.CardGrid.Size = New System.Drawing.Size(794, 326)
        Me.CardGrid.TabIndex = 206
        '
        'DebtorCardsForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(794, 422)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDebtorCards"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Банковские карты должника"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnBlockCard As System.Windows.Forms.Button
    Friend WithEvents btnChangeCardData As System.Windows.Forms.Button
    Friend WithEvents btnDeleteCard As System.Windows.Forms.Button
    Friend WithEvents btnAddDebtorCard As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnBankTransferCertificate As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CardGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents Panel3 As Panel
End Class
End Namespace
