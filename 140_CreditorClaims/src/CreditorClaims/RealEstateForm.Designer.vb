Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RealEstateForm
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
        Me.components = New System.ComponentModel.Container()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblAppointmentObject = New System.Windows.Forms.Label()
        Me.comboAppointmentObject = New System.Windows.Forms.ComboBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.lblKadastrNumber = New System.Windows.Forms.Label()
        Me.txtKadastrNumber = New System.Windows.Forms.TextBox()
        Me.lblNameObject = New System.Windows.Forms.Label()
        Me.comboNameObject = New System.Windows.Forms.ComboBox()
        Me.lblSquare = New System.Windows.Forms.Label()
        Me.txtSquareObject = New System.Windows.Forms.TextBox()
        Me.lblSquareObject = New System.Windows.Forms.Label()
        Me.btnAddObject = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pvNameObject = New OBVEVO.Common.PointValidate()
        Me.lblNameNewObject = New System.Windows.Forms.Label()
        Me.txtNameNewObject = New System.Windows.Forms.TextBox()
        Me.btnToNext = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblAddress
        '
        Me.lblAddress.Location = New System.Drawing.Point(9, 143)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(212, 17)
        Me.lblAddress.TabIndex = 8
        Me.lblAddress.Text = "Адрес (местоположение) объекта"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(227, 140)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(316, 20)
        Me.txtAddress.TabIndex = 9
        Me.txtAddress.Tag = "0"
        '
        'lblAppointmentObject
        '
        Me.lblAppointmentObject.Location = New System.Drawing.Point(9, 89)
        Me.lblAppointmentObject.Name = "lblAppointmentObject"
        Me.lblAppointmentObject.Size = New System.Drawing.Size(212, 17)
        Me.lblAppointmentObject.TabIndex = 4
        Me.lblAppointmentObject.Text = "Назначение объекта"
        '
        'comboAppointmentObject
        '
        Me.comboAppointmentObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAppointmentObject.ItemHeight = 13
        Me.comboAppointmentObject.Location = New System.Drawing.Point(227, 86)
        Me.comboAppointmentObject.MaxDropDownItems = 20
        Me.comboAppointmentObject.Name = "comboAppointmentObject"
        Me.comboAppointmentObject.Size = New System.Drawing.Size(316, 21)
        Me.comboAppointmentObject.TabIndex = 5
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(9, 171)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(212, 17)
        Me.lblInfo.TabIndex = 10
        Me.lblInfo.Text = "Дополнительная информация"
        '
        'txtInfo
        '
        Me.txtInfo.Location = New System.Drawing.Point(227, 168)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.Size = New System.Drawing.Size(316, 60)
        Me.txtInfo.TabIndex = 11
        Me.txtInfo.Tag = "0"
        '
        'lblKadastrNumber
        '
        Me.lblKadastrNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblKadastrNumber.ForeColor = System.Drawing.Color.Black
        Me.lblKadastrNumber.Location = New System.Drawing.Point(9, 33)
        Me.lblKadastrNumber.Name = "lblKadastrNumber"
        Me.lblKadastrNumber.Size = New System.Drawing.Size(212, 17)
        Me.lblKadastrNumber.TabIndex = 0
        Me.lblKadastrNumber.Text = "Кадастровый (или условный) номер"
        '
        'txtKadastrNumber
        '
        Me.txtKadastrNumber.Location = New System.Drawing.Point(227, 30)
        Me.txtKadastrNumber.MaxLength = 50
        Me.txtKadastrNumber.Name = "txtKadastrNumber"
        Me.txtKadastrNumber.Size = New System.Drawing.Size(162, 20)
        Me.txtKadastrNumber.TabIndex = 1
        Me.txtKadastrNumber.Tag = "0"
        '
        'lblNameObject
        '
        Me.lblNameObject.Location = New System.Drawing.Point(9, 61)
        Me.lblNameObject.Name = "lblNameObject"
        Me.lblNameObject.Size = New System.Drawing.Size(195, 17)
        Me.lblNameObject.TabIndex = 2
        Me.lblNameObject.Text = "Наименование объекта"
        '
        'comboNameObject
        '
        Me.comboNameObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboNameObject.FormattingEnabled = True
        Me.comboNameObject.ItemHeight = 13
        Me.comboNameObject.Items.AddRange(New Object() {"Земельный участок", "Здания", "Сооружения", "Изолированное помещение"})
        Me.comboNameObject.Location = New System.Drawing.Point(227, 58)
        Me.comboNameObject.Name = "comboNameObject"
        Me.comboNameObject.Size = New System.Drawing.Size(162, 21)
        Me.comboNameObject.TabIndex = 3
        '
        'lblSquare
        '
        Me.lblSquare.BackColor = System.Drawing.Color.Transparent
        Me.lblSquare.ForeColor = System.Drawing.Color.Black
        Me.lblSquare.Location = New System.Drawing.Point(300, 116)
        Me.lblSquare.Name = "lblSquare"
        Me.lblSquare.Size = New System.Drawing.Size(47, 17)
        Me.lblSquare.TabIndex = 0
        Me.lblSquare.Text = "кв. м."
        '
        'txtSquareObject
        '
        Me.txtSquareObject.Location = New System.Drawing.Point(227, 113)
        Me.txtSquareObject.MaxLength = 50
        Me.txtSquareObject.Name = "txtSquareObject"
        Me.txtSquareObject.Size = New System.Drawing.Size(67, 20)
        Me.txtSquareObject.TabIndex = 7
        Me.txtSquareObject.Tag = "0"
        Me.txtSquareObject.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSquareObject
        '
        Me.lblSquareObject.BackColor = System.Drawing.Color.Transparent
        Me.lblSquareObject.ForeColor = System.Drawing.Color.Black
        Me.lblSquareObject.Location = New System.Drawing.Point(9, 116)
        Me.lblSquareObject.Name = "lblSquareObject"
        Me.lblSquareObject.Size = New System.Drawing.Size(121, 17)
        Me.lblSquareObject.TabIndex = 6
        Me.lblSquareObject.Text = "Площадь объекта"
        '
        'btnAddObject
        '
        Me.btnAddObject.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddObject.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddObject.Location = New System.Drawing.Point(184, 340)
        Me.btnAddObject.Name = "btnAddObject"
        Me.btnAddObject.Size = New System.Drawing.Size(265, 22)
        Me.btnAddObject.TabIndex = 12
        Me.btnAddObject.Text = "Записать и добавить объект в конкурсную массу"
        Me.btnAddObject.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(455, 340)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 22)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pvNameObject
        '
        Me.pvNameObject.Location = New System.Drawing.Point(210, 62)
        Me.pvNameObject.Name = "pvNameObject"
        Me.pvNameObject.Size = New System.Drawing.Size(11, 14)
        Me.pvNameObject.TabIndex = 74
        '
        'lblNameNewObject
        '
        Me.lblNameNewObject.Location = New System.Drawing.Point(9, 237)
        Me.lblNameNewObject.Name = "lblNameNewObject"
        Me.lblNameNewObject.Size = New System.Drawing.Size(212, 17)
        Me.lblNameNewObject.TabIndex = 75
        Me.lblNameNewObject.Text = "Наименование объекта недвижимости"
        '
        'txtNameNewObject
        '
        Me.txtNameNewObject.Location = New System.Drawing.Point(12, 257)
        Me.txtNameNewObject.Multiline = True
        Me.txtNameNewObject.Name = "txtNameNewObject"
        Me.txtNameNewObject.Size = New System.Drawing.Size(531, 64)
        Me.txtNameNewObject.TabIndex = 76
        Me.txtNameNewObject.Tag = "0"
        '
        'btnToNext
        '
        Me.btnToNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnToNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnToNext.Location = New System.Drawing.Point(35, 340)
        Me.btnToNext.Name = "btnToNext"
        Me.btnToNext.Size = New System.Drawing.Size(135, 22)
        Me.btnToNext.TabIndex = 77
        Me.btnToNext.Text = "Перейти к следующему"
        Me.btnToNext.UseVisualStyleBackColor = True
        '
        'FormRealEstate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(555, 373)
        Me.Controls.Add(Me.btnToNext)
        Me.Controls.Add(Me.lblNameNewObject)
        Me.Controls.Add(Me.txtNameNewObject)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.lblAppointmentObject)
        Me.Controls.Add(Me.comboAppointmentObject)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.lblKadastrNumber)
        Me.Controls.Add(Me.txtKadastrNumber)
        Me.Controls.Add(Me.lblNameObject)
        Me.Controls.Add(Me.comboNameObject)
        Me.Controls.Add(Me.lblSquare)
        Me.Controls.Add(Me.txtSquareObject)
        Me.Controls.Add(Me.lblSquareObject)
        Me.Controls.Add(Me.pvNameObject)
        Me.Controls.Add(Me.btnAddObject)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRealEstate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Информация о недвижимости из Росреестра"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnToNext As System.Windows.Forms.Button
    Friend WithEvents txtKadastrNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtSquareObject As System.Windows.Forms.TextBox
    Friend WithEvents lblKadastrNumber As System.Windows.Forms.Label
    Friend WithEvents lblNameObject As System.Windows.Forms.Label
    Friend WithEvents lblAppointmentObject As System.Windows.Forms.Label
    Friend WithEvents lblSquareObject As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents comboNameObject As System.Windows.Forms.ComboBox
    Friend WithEvents comboAppointmentObject As System.Windows.Forms.ComboBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents btnAddObject As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblSquare As System.Windows.Forms.Label
    Friend WithEvents pvNameObject As OBVEVO.Common.PointValidate
    Friend WithEvents lblNameNewObject As System.Windows.Forms.Label
    Friend WithEvents txtNameNewObject As System.Windows.Forms.TextBox
End Class
End Namespace
