Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebtorAccountPropsForm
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
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.pnlContentGrid = New System.Windows.Forms.Panel()
        Me.debtorAccountsGrid = New OBVEVO.UIBase.BaseXceedListControl()
        Me.pnlBottomContent = New System.Windows.Forms.Panel()
        Me.btnDefaultSumm = New System.Windows.Forms.Button()
        Me.lblSummRub = New System.Windows.Forms.Label()
        Me.txtSaldo = New System.Windows.Forms.TextBox()
        Me.lblSaldoAccountGroup = New System.Windows.Forms.Label()
        Me.pnlTopContent = New System.Windows.Forms.Panel()
        Me.txtMainAccount = New System.Windows.Forms.TextBox()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.lblAccountName = New System.Windows.Forms.Label()
        Me.txtProcBeginDate = New System.Windows.Forms.TextBox()
        Me.lblMainAccount = New System.Windows.Forms.Label()
        Me.lblDebtorAccountState = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlBorder = New System.Windows.Forms.Panel()
        Me.pnlContent.SuspendLayout()
        Me.pnlContentGrid.SuspendLayout()
        Me.pnlBottomContent.SuspendLayout()
        Me.pnlTopContent.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.pnlContentGrid)
        Me.pnlContent.Controls.Add(Me.pnlBottomContent)
        Me.pnlContent.Controls.Add(Me.pnlTopContent)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(624, 365)
        Me.pnlContent.TabIndex = 0
        '
        'pnlContentGrid
        '
        Me.pnlContentGrid.BackColor = System.Drawing.Color.White
        Me.pnlContentGrid.Controls.Add(Me.debtorAccountsGrid)
        Me.pnlContentGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContentGrid.Location = New System.Drawing.Point(0, 89)
        Me.pnlContentGrid.Name = "pnlContentGrid"
        Me.pnlContentGrid.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.pnlContentGrid.Size = New System.Drawing.Size(624, 201)
        Me.pnlContentGrid.TabIndex = 9
        '
        'debtorAccountsGrid
        '
        Me.debtorAccountsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.debtorAccountsGrid.Location = New System.Drawing.Point(10, 0)
        Me.debtorAccountsGrid.Name = "debtorAccountsGrid"
        Me.debtorAccountsGrid.Size = New System.Drawing.Size(614, 201)
        Me.debtorAccountsGrid.TabIndex = 1
        '
        'pnlBottomContent
        '
        Me.pnlBottomContent.BackColor = System.Drawing.SystemColors.Control
        Me.pnlBottomContent.Controls.Add(Me.btnDefaultSumm)
        Me.pnlBottomContent.Controls.Add(Me.lblSummRub)
        Me.pnlBottomContent.Controls.Add(Me.txtSaldo)
        Me.pnlBottomContent.Controls.Add(Me.lblSaldoAccountGroup)
        Me.pnlBottomContent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomContent.Location = New System.Drawing.Point(0, 290)
        Me.pnlBottomContent.Name = "pnlBottomContent"
        Me.pnlBottomContent.Size = New System.Drawing.Size(624, 75)
        Me.pnlBottomContent.TabIndex = 8
        '
        'btnDefaultSumm
        '
        Me.btnDefaultSumm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDefaultSumm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnDefaultSumm.Location = New System.Drawing.Point(465, 6)
        Me.btnDefaultSumm.Name = "btnDefaultSumm"
        Me.btnDefaultSumm.Size = New System.Drawing.Size(147, 23)
        Me.btnDefaultSumm.TabIndex = 3
        Me.btnDefaultSumm.Text = "Сумма по умолчанию"
        Me.btnDefaultSumm.UseVisualStyleBackColor = True
        '
        'lblSummRub
        '
        Me.lblSummRub.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummRub.AutoSize = True
        Me.lblSummRub.Location = New System.Drawing.Point(436, 10)
        Me.lblSummRub.Name = "lblSummRub"
        Me.lblSummRub.Size = New System.Drawing.Size(27, 13)
        Me.lblSummRub.TabIndex = 2
        Me.lblSummRub.Text = "руб."
        '
        'txtSaldo
        '
        Me.txtSaldo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSaldo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtSaldo.Location = New System.Drawing.Point(340, 7)
        Me.txtSaldo.Name = "txtSaldo"
        Me.txtSaldo.Size = New System.Drawing.Size(89, 21)
        Me.txtSaldo.TabIndex = 1
        Me.txtSaldo.Text = "999999999.00"
        Me.txtSaldo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSaldoAccountGroup
        '
        Me.lblSaldoAccountGroup.AutoSize = True
        Me.lblSaldoAccountGroup.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSaldoAccountGroup.Location = New System.Drawing.Point(3, 10)
        Me.lblSaldoAccountGroup.Name = "lblSaldoAccountGroup"
        Me.lblSaldoAccountGroup.Size = New System.Drawing.Size(190, 13)
        Me.lblSaldoAccountGroup.TabIndex = 0
        Me.lblSaldoAccountGroup.Text = "Начальное сальдо учётной группы:"
        '
        'pnlTopContent
        '
        Me.pnlTopContent.Controls.Add(Me.txtMainAccount)
        Me.pnlTopContent.Controls.Add(Me.txtAccountName)
        Me.pnlTopContent.Controls.Add(Me.DatePicker1)
        Me.pnlTopContent.Controls.Add(Me.lblAccountName)
        Me.pnlTopContent.Controls.Add(Me.txtProcBeginDate)
        Me.pnlTopContent.Controls.Add(Me.lblMainAccount)
        Me.pnlTopContent.Controls.Add(Me.lblDebtorAccountState)
        Me.pnlTopContent.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopContent.Name = "pnlTopContent"
        Me.pnlTopContent.Size = New System.Drawing.Size(624, 89)
        Me.pnlTopContent.TabIndex = 7
        '
        'txtMainAccount
        '
        Me.txtMainAccount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMainAccount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtMainAccount.Location = New System.Drawing.Point(97, 34)
        Me.txtMainAccount.Name = "txtMainAccount"
        Me.txtMainAccount.Size = New System.Drawing.Size(515, 21)
        Me.txtMainAccount.TabIndex = 7
        '
        'txtAccountName
        '
        Me.txtAccountName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAccountName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtAccountName.Location = New System.Drawing.Point(97, 8)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(515, 21)
        Me.txtAccountName.TabIndex = 1
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.LongFormatWithoutBays
        Me.DatePicker1.Enabled = False
        Me.DatePicker1.Location = New System.Drawing.Point(383, 63)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 6
        '
        'lblAccountName
        '
        Me.lblAccountName.AutoSize = True
        Me.lblAccountName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblAccountName.Location = New System.Drawing.Point(2, 11)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(87, 13)
        Me.lblAccountName.TabIndex = 0
        Me.lblAccountName.Text = "Наименование: "
        '
        'txtProcBeginDate
        '
        Me.txtProcBeginDate.Enabled = False
        Me.txtProcBeginDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtProcBeginDate.Location = New System.Drawing.Point(301, 61)
        Me.txtProcBeginDate.Name = "txtProcBeginDate"
        Me.txtProcBeginDate.Size = New System.Drawing.Size(75, 21)
        Me.txtProcBeginDate.TabIndex = 5
        '
        'lblMainAccount
        '
        Me.lblMainAccount.AutoSize = True
        Me.lblMainAccount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMainAccount.Location = New System.Drawing.Point(2, 37)
        Me.lblMainAccount.Name = "lblMainAccount"
        Me.lblMainAccount.Size = New System.Drawing.Size(89, 13)
        Me.lblMainAccount.TabIndex = 2
        Me.lblMainAccount.Text = "Основной счёт: "
        '
        'lblDebtorAccountState
        '
        Me.lblDebtorAccountState.AutoSize = True
        Me.lblDebtorAccountState.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDebtorAccountState.Location = New System.Drawing.Point(2, 63)
        Me.lblDebtorAccountState.Name = "lblDebtorAccountState"
        Me.lblDebtorAccountState.Size = New System.Drawing.Size(295, 13)
        Me.lblDebtorAccountState.TabIndex = 4
        Me.lblDebtorAccountState.Text = "Состояние счетов должника на дату начала процедуры"
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.pnlBorder)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 325)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(624, 40)
        Me.pnlButtons.TabIndex = 1
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOk.Location = New System.Drawing.Point(539, 9)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'pnlBorder
        '
        Me.pnlBorder.BackColor = System.Drawing.Color.FromArgb(CType(CType(137, Byte), Integer), CType(CType(140, Byte), Integer), CType(CType(149, Byte), Integer))
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBorder.Location = New System.Drawing.Point(0, 0)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(624, 1)
        Me.pnlBorder.TabIndex = 1
        '
        'FormDebtorAccountProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 365)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlContent)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDebtorAccountProps"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства Учётной группы - Средства должника"
        Me.pnlContent.ResumeLayout(False)
        Me.pnlContentGrid.ResumeLayout(False)
        Me.pnlBottomContent.ResumeLayout(False)
        Me.pnlBottomContent.PerformLayout()
        Me.pnlTopContent.ResumeLayout(False)
        Me.pnlTopContent.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomContent As System.Windows.Forms.Panel
    Friend WithEvents pnlTopContent As System.Windows.Forms.Panel
    Friend WithEvents txtAccountName As System.Windows.Forms.TextBox
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents lblAccountName As System.Windows.Forms.Label
    Friend WithEvents txtProcBeginDate As System.Windows.Forms.TextBox
    Friend WithEvents lblMainAccount As System.Windows.Forms.Label
    Friend WithEvents lblDebtorAccountState As System.Windows.Forms.Label
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnDefaultSumm As System.Windows.Forms.Button
    Friend WithEvents lblSummRub As System.Windows.Forms.Label
    Friend WithEvents txtSaldo As System.Windows.Forms.TextBox
    Friend WithEvents lblSaldoAccountGroup As System.Windows.Forms.Label
    Friend WithEvents pnlContentGrid As System.Windows.Forms.Panel
    Friend WithEvents debtorAccountsGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents txtMainAccount As System.Windows.Forms.TextBox
    Friend WithEvents pnlBorder As System.Windows.Forms.Panel
End Class
End Namespace
