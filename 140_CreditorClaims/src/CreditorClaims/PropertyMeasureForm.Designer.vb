Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertyMeasureForm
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
        Me.components = New System.ComponentModel.Container()
        Me.panelWithButtons = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.panel = New System.Windows.Forms.Panel
        Me.pvVidMeasure = New OBVEVO.Common.PointValidate
        Me.lblVidMeasure = New System.Windows.Forms.Label
        Me.comboBoxVidMeasure = New System.Windows.Forms.ComboBox
        Me.lblTakenMeasure = New System.Windows.Forms.Label
        Me.txtTakenMeasure = New System.Windows.Forms.TextBox
        Me.lblDateTakenMeasure = New System.Windows.Forms.Label
        Me.dataPicker = New OBVEVO.Common.DatePicker
        Me.mtbDateTakenMeasure = New System.Windows.Forms.MaskedTextBox
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.lblResult = New System.Windows.Forms.Label
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelWithButtons.SuspendLayout()
        Me.panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelWithButtons
        '
        Me.panelWithButtons.Controls.Add(Me.btnCancel)
        Me.panelWithButtons.Controls.Add(Me.btnOK)
        Me.panelWithButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelWithButtons.Location = New System.Drawing.Point(4, 292)
        Me.panelWithButtons.Name = "panelWithButtons"
        Me.panelWithButtons.Size = New System.Drawing.Size(629, 36)
        Me.panelWithButtons.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(527, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Отмена"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(425, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "ОК"
        '
        'panel
        '
        Me.panel.Controls.Add(Me.pvVidMeasure)
        Me.panel.Controls.Add(Me.lblVidMeasure)
        Me.panel.Controls.Add(Me.comboBoxVidMeasure)
        Me.panel.Controls.Add(Me.lblTakenMeasure)
        Me.panel.Controls.Add(Me.txtTakenMeasure)
        Me.panel.Controls.Add(Me.lblDateTakenMeasure)
        Me.panel.Controls.Add(Me.dataPicker)
        Me.panel.Controls.Add(Me.mtbDateTakenMeasure)
        Me.panel.Controls.Add(Me.txtResult)
        Me.panel.Controls.Add(Me.lblResult)
        Me.panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel.Location = New System.Drawing.Point(4, 4)
        Me.panel.Name = "panel"
        Me.panel.Size = New System.Drawing.Size(629, 288)
        Me.panel.TabIndex = 20
        '
        'pvVidMeasure
        '
        Me.pvVidMeasure.Location = New System.Drawing.Point(127, 14)
        Me.pvVidMeasure.Name = "pvVidMeasure"
        Me.pvVidMeasure.Size = New System.Drawing.Size(11, 14)
        Me.pvVidMeasure.TabIndex = 10
        '
        'lblVidMeasure
        '
        Me.lblVidMeasure.AutoSize = True
        Me.lblVidMeasure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblVidMeasure.Location = New System.Drawing.Point(11, 14)
        Me.lblVidMeasure.Name = "lblVidMeasure"
        Me.lblVidMeasure.Size = New System.Drawing.Size(60, 13)
        Me.lblVidMeasure.TabIndex = 1
        Me.lblVidMeasure.Text = "Вид меры:"
        '
        'comboBoxVidMeasure
        '
        Me.comboBoxVidMeasure.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboBoxVidMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxVidMeasure.ItemHeight = 13
        Me.comboBoxVidMeasure.Location = New System.Drawing.Point(144, 11)
        Me.comboBoxVidMeasure.Name = "comboBoxVidMeasure"
        Me.comboBoxVidMeasure.Size = New System.Drawing.Size(479, 21)
        Me.comboBoxVidMeasure.TabIndex = 2
        '
        'lblTakenMeasure
        '
        Me.lblTakenMeasure.AutoSize = True
        Me.lblTakenMeasure.Location = New System.Drawing.Point(8, 41)
        Me.lblTakenMeasure.Name = "lblTakenMeasure"
        Me.lblTakenMeasure.Size = New System.Drawing.Size(88, 13)
        Me.lblTakenMeasure.TabIndex = 3
        Me.lblTakenMeasure.Text = "Принятая мера:"
        '
        'txtTakenMeasure
        '
        Me.txtTakenMeasure.Location = New System.Drawing.Point(144, 38)
        Me.txtTakenMeasure.Multiline = True
        Me.txtTakenMeasure.Name = "txtTakenMeasure"
        Me.txtTakenMeasure.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTakenMeasure.Size = New System.Drawing.Size(479, 68)
        Me.txtTakenMeasure.TabIndex = 4
        '
        'lblDateTakenMeasure
        '
        Me.lblDateTakenMeasure.AutoSize = True
        Me.lblDateTakenMeasure.Location = New System.Drawing.Point(10, 115)
        Me.lblDateTakenMeasure.Name = "lblDateTakenMeasure"
        Me.lblDateTakenMeasure.Size = New System.Drawing.Size(117, 13)
        Me.lblDateTakenMeasure.TabIndex = 5
        Me.lblDateTakenMeasure.Text = "Дата принятия меры:"
        '
        'dataPicker
        '
        Me.dataPicker.DateFormat = OBVEVO.Common.Util.DateFormat.DateOnly
        Me.dataPicker.Location = New System.Drawing.Point(279, 113)
        Me.dataPicker.Name = "dataPicker"
        Me.dataPicker.Size = New System.Drawing.Size(16, 16)
        Me.dataPicker.TabIndex = 7
        '
        'mtbDateTakenMeasure
        '
        Me.mtbDateTakenMeasure.Location = New System.Drawing.Point(144, 112)
        Me.mtbDateTakenMeasure.Name = "mtbDateTakenMeasure"
        Me.mtbDateTakenMeasure.Size = New System.Drawing.Size(131, 20)
        Me.mtbDateTakenMeasure.TabIndex = 6
        Me.mtbDateTakenMeasure.Mask = "00/00/0000"
        Me.mtbDateTakenMeasure.ValidatingType = GetType(Date)
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(144, 138)
        Me.txtResult.Multiline = True
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtResult.Size = New System.Drawing.Size(479, 144)
        Me.txtResult.TabIndex = 9
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.Location = New System.Drawing.Point(10, 141)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(62, 13)
        Me.lblResult.TabIndex = 8
        Me.lblResult.Text = "Результат:"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'PropertyMeasureForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(637, 332)
        Me.Controls.Add(Me.panel)
        Me.Controls.Add(Me.panelWithButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerMeasureProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Меры по обеспечению сохранности имущества должника"
        Me.panelWithButtons.ResumeLayout(False)
        Me.panel.ResumeLayout(False)
        Me.panel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblVidMeasure As System.Windows.Forms.Label
    Friend WithEvents comboBoxVidMeasure As System.Windows.Forms.ComboBox
    Friend WithEvents lblTakenMeasure As System.Windows.Forms.Label
    Friend WithEvents txtTakenMeasure As System.Windows.Forms.TextBox
    Friend WithEvents lblDateTakenMeasure As System.Windows.Forms.Label
    Friend WithEvents mtbDateTakenMeasure As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dataPicker As OBVEVO.Common.DatePicker
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents panel As System.Windows.Forms.Panel
    Friend WithEvents panelWithButtons As System.Windows.Forms.Panel
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents pvVidMeasure As OBVEVO.Common.PointValidate
End Class
End Namespace
