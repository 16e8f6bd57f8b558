Namespace CreditorClaims
Partial Class SoldItemPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Внимание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lblSoldDate = New System.Windows.Forms.Label()
        Me.mtbSoldDate = New System.Windows.Forms.MaskedTextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtSoldContractNumber = New System.Windows.Forms.TextBox()
        Me.txtPriceSold = New System.Windows.Forms.TextBox()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.dtpSoldDate = New OBVEVO.Common.DatePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblRelatedRecords = New System.Windows.Forms.Label()
        Me.lnkIncome = New System.Windows.Forms.LinkLabel()
        Me.lnkTransfer = New System.Windows.Forms.LinkLabel()
        Me.lblMethodImplementation = New System.Windows.Forms.Label()
        Me.cbPaid = New System.Windows.Forms.CheckBox()
        Me.cmbMethodImplementation = New System.Windows.Forms.ComboBox()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 56)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 20)
        Me.Label2.TabIndex = 72
        Me.Label2.Text = "Номер договора:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 30)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 20)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Цена продажи:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label17.Location = New System.Drawing.Point(3, 29)
        Me.Label17.Margin = New System.Windows.Forms.Padding(3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(94, 13)
        Me.Label17.TabIndex = 66
        Me.Label17.Text = "Номер договора:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSoldDate
        '
        Me.lblSoldDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblSoldDate.AutoSize = True
        Me.lblSoldDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSoldDate.Location = New System.Drawing.Point(103, 55)
        Me.lblSoldDate.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSoldDate.Name = "lblSoldDate"
        Me.lblSoldDate.Size = New System.Drawing.Size(114, 20)
        Me.lblSoldDate.TabIndex = 68
        Me.lblSoldDate.Text = "Дата договора: "
        Me.lblSoldDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtbSoldDate
        '
        Me.mtbSoldDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mtbSoldDate.Enabled = False
        Me.mtbSoldDate.Location = New System.Drawing.Point(123, 82)
        Me.mtbSoldDate.Mask = "00/00/0000"
        Me.mtbSoldDate.Name = "mtbSoldDate"
        Me.mtbSoldDate.Size = New System.Drawing.Size(114, 20)
        Me.mtbSoldDate.TabIndex = 67
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(3, 29)
        Me.Label14.Margin = New System.Windows.Forms.Padding(3)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(94, 13)
        Me.Label14.TabIndex = 63
        Me.Label14.Text = "руб."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSoldContractNumber
        '
        Me.txtSoldContractNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpMain.SetColumnSpan(Me.txtSoldContractNumber, 2)
        Me.txtSoldContractNumber.Enabled = False
        Me.txtSoldContractNumber.Location = New System.Drawing.Point(123, 56)
        Me.txtSoldContractNumber.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.txtSoldContractNumber.MaxLength = 50
        Me.txtSoldContractNumber.Name = "txtSoldContractNumber"
        Me.txtSoldContractNumber.Size = New System.Drawing.Size(142, 20)
        Me.txtSoldContractNumber.TabIndex = 65
        '
        'txtPriceSold
        '
        Me.txtPriceSold.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPriceSold.Enabled = False
        Me.txtPriceSold.Location = New System.Drawing.Point(123, 30)
        Me.txtPriceSold.Name = "txtPriceSold"
        Me.txtPriceSold.Size = New System.Drawing.Size(114, 20)
        Me.txtPriceSold.TabIndex = 62
        Me.txtPriceSold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 4
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.txtPriceSold, 1, 1)
        Me.tlpMain.Controls.Add(Me.txtSoldContractNumber, 1, 2)
        Me.tlpMain.Controls.Add(Me.dtpSoldDate, 2, 3)
        Me.tlpMain.Controls.Add(Me.mtbSoldDate, 1, 3)
        Me.tlpMain.Controls.Add(Me.Label1, 0, 1)
        Me.tlpMain.Controls.Add(Me.Label2, 0, 2)
        Me.tlpMain.Controls.Add(Me.Label3, 2, 1)
        Me.tlpMain.Controls.Add(Me.Label4, 0, 3)
        Me.tlpMain.Controls.Add(Me.lblRelatedRecords, 0, 4)
        Me.tlpMain.Controls.Add(Me.lnkIncome, 1, 4)
        Me.tlpMain.Controls.Add(Me.lnkTransfer, 1, 5)
        Me.tlpMain.Controls.Add(Me.lblMethodImplementation, 0, 0)
        Me.tlpMain.Controls.Add(Me.cbPaid, 3, 1)
        Me.tlpMain.Controls.Add(Me.cmbMethodImplementation, 1, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 6
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(362, 143)
        Me.tlpMain.TabIndex = 70
        '
        'dtpSoldDate
        '
        Me.dtpSoldDate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.dtpSoldDate.DateFormat = OBVEVO.Common.Util.DateFormat.Undefined
        Me.dtpSoldDate.Enabled = False
        Me.dtpSoldDate.Location = New System.Drawing.Point(242, 84)
        Me.dtpSoldDate.Margin = New System.Windows.Forms.Padding(2)
        Me.dtpSoldDate.Name = "dtpSoldDate"
        Me.dtpSoldDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpSoldDate.TabIndex = 69
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(243, 30)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 20)
        Me.Label3.TabIndex = 73
        Me.Label3.Text = "руб."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(3, 82)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(114, 20)
        Me.Label4.TabIndex = 74
        Me.Label4.Text = "Дата договора:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRelatedRecords
        '
        Me.lblRelatedRecords.AutoSize = True
        Me.lblRelatedRecords.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRelatedRecords.Location = New System.Drawing.Point(3, 108)
        Me.lblRelatedRecords.Margin = New System.Windows.Forms.Padding(3)
        Me.lblRelatedRecords.Name = "lblRelatedRecords"
        Me.lblRelatedRecords.Size = New System.Drawing.Size(114, 13)
        Me.lblRelatedRecords.TabIndex = 75
        Me.lblRelatedRecords.Text = "Связанные записи:"
        Me.lblRelatedRecords.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRelatedRecords.Visible = False
        '
        'lnkIncome
        '
        Me.lnkIncome.AutoSize = True
        Me.lnkIncome.Location = New System.Drawing.Point(123, 108)
        Me.lnkIncome.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkIncome.Name = "lnkIncome"
        Me.lnkIncome.Size = New System.Drawing.Size(39, 13)
        Me.lnkIncome.TabIndex = 76
        Me.lnkIncome.TabStop = True
        Me.lnkIncome.Text = "Доход"
        Me.lnkIncome.Visible = False
        '
        'lnkTransfer
        '
        Me.lnkTransfer.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.lnkTransfer, 2)
        Me.lnkTransfer.Location = New System.Drawing.Point(123, 127)
        Me.lnkTransfer.Margin = New System.Windows.Forms.Padding(3)
        Me.lnkTransfer.Name = "lnkTransfer"
        Me.lnkTransfer.Size = New System.Drawing.Size(95, 13)
        Me.lnkTransfer.TabIndex = 77
        Me.lnkTransfer.TabStop = True
        Me.lnkTransfer.Text = "Перенос задатка"
        Me.lnkTransfer.Visible = False
        '
        'lblMethodImplementation
        '
        Me.lblMethodImplementation.AutoSize = True
        Me.lblMethodImplementation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMethodImplementation.Location = New System.Drawing.Point(3, 3)
        Me.lblMethodImplementation.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMethodImplementation.Name = "lblMethodImplementation"
        Me.lblMethodImplementation.Size = New System.Drawing.Size(114, 21)
        Me.lblMethodImplementation.TabIndex = 78
        Me.lblMethodImplementation.Text = "Способ реализации:"
        Me.lblMethodImplementation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbPaid
        '
        Me.cbPaid.AutoSize = True
        Me.cbPaid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbPaid.Location = New System.Drawing.Point(278, 30)
        Me.cbPaid.Name = "cbPaid"
        Me.cbPaid.Size = New System.Drawing.Size(81, 20)
        Me.cbPaid.TabIndex = 79
        Me.cbPaid.Text = "Оплачено"
        Me.cbPaid.UseVisualStyleBackColor = True
        '
        'cmbMethodImplementation
        '
        Me.tlpMain.SetColumnSpan(Me.cmbMethodImplementation, 3)
        Me.cmbMethodImplementation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbMethodImplementation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMethodImplementation.FormattingEnabled = True
        Me.cmbMethodImplementation.Location = New System.Drawing.Point(123, 3)
        Me.cmbMethodImplementation.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cmbMethodImplementation.Name = "cmbMethodImplementation"
        Me.cmbMethodImplementation.Size = New System.Drawing.Size(239, 21)
        Me.cmbMethodImplementation.TabIndex = 80
        '
        'ItemSold
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "ItemSold"
        Me.Size = New System.Drawing.Size(362, 143)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblSoldDate As System.Windows.Forms.Label
    Friend WithEvents mtbSoldDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtSoldContractNumber As System.Windows.Forms.TextBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtPriceSold As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dtpSoldDate As OBVEVO.Common.DatePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblRelatedRecords As System.Windows.Forms.Label
    Friend WithEvents lnkIncome As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkTransfer As System.Windows.Forms.LinkLabel
    Friend WithEvents lblMethodImplementation As System.Windows.Forms.Label
    Friend WithEvents cbPaid As System.Windows.Forms.CheckBox
    Friend WithEvents cmbMethodImplementation As System.Windows.Forms.ComboBox

End Class
End Namespace
