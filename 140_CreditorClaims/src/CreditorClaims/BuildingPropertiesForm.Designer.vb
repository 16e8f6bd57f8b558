Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BuildingPropertiesForm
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
        Me.pnlCommon = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tpValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbTabs = New System.Windows.Forms.TabControl()
        Me.tpGeneral = New System.Windows.Forms.TabPage()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.tbNumber = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblNumber = New System.Windows.Forms.Label()
        Me.gbAddress = New System.Windows.Forms.GroupBox()
        Me.lblAddress2 = New System.Windows.Forms.Label()
        Me.lblCity2 = New System.Windows.Forms.Label()
        Me.lblRegion2 = New System.Windows.Forms.Label()
        Me.lblPostIndex2 = New System.Windows.Forms.Label()
        Me.txtAddress1 = New System.Windows.Forms.TextBox()
        Me.txtCity1 = New System.Windows.Forms.TextBox()
        Me.cbRegion1 = New System.Windows.Forms.ComboBox()
        Me.txtPostIndex1 = New System.Windows.Forms.TextBox()
        Me.lnkCopyFullAddress = New System.Windows.Forms.LinkLabel()
        Me.pnlCommon.SuspendLayout()
        Me.tbTabs.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.gbAddress.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCommon
        '
        Me.pnlCommon.Controls.Add(Me.btnOK)
        Me.pnlCommon.Controls.Add(Me.btnCancel)
        Me.pnlCommon.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCommon.Location = New System.Drawing.Point(4, 274)
        Me.pnlCommon.Name = "pnlCommon"
        Me.pnlCommon.Size = New System.Drawing.Size(618, 32)
        Me.pnlCommon.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(414, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "ОК"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(516, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Отмена"
        '
        'tbTabs
        '
        Me.tbTabs.Controls.Add(Me.tpGeneral)
        Me.tbTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbTabs.Location = New System.Drawing.Point(4, 4)
        Me.tbTabs.Name = "tbTabs"
        Me.tbTabs.SelectedIndex = 0
        Me.tbTabs.Size = New System.Drawing.Size(618, 270)
        Me.tbTabs.TabIndex = 3
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpGeneral.Controls.Add(Me.pnlMain)
        Me.tpGeneral.Controls.Add(Me.gbAddress)
        Me.tpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGeneral.Size = New System.Drawing.Size(610, 244)
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Text = "Общие"
        '
        'pnlMain
        '
        Me.pnlMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMain.Controls.Add(Me.tbName)
        Me.pnlMain.Controls.Add(Me.tbNumber)
        Me.pnlMain.Controls.Add(Me.lblName)
        Me.pnlMain.Controls.Add(Me.lblNumber)
        Me.pnlMain.Location = New System.Drawing.Point(6, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(598, 75)
        Me.pnlMain.TabIndex = 7
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.Location = New System.Drawing.Point(111, 36)
        Me.tbName.MaxLength = 255
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(479, 21)
        Me.tbName.TabIndex = 8
        '
        'tbNumber
        '
        Me.tbNumber.Location = New System.Drawing.Point(111, 8)
        Me.tbNumber.MaxLength = 10
        Me.tbNumber.Name = "tbNumber"
        Me.tbNumber.Size = New System.Drawing.Size(60, 21)
        Me.tbNumber.TabIndex = 7
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Location = New System.Drawing.Point(9, 39)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(84, 13)
        Me.lblName.TabIndex = 6
        Me.lblName.Text = "Наименование:"
        '
        'lblNumber
        '
        Me.lblNumber.AutoSize = True
        Me.lblNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumber.Location = New System.Drawing.Point(9, 11)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(61, 13)
        Me.lblNumber.TabIndex = 5
        Me.lblNumber.Text = "Номер п/п:"
        '
        'gbAddress
        '
        Me.gbAddress.Controls.Add(Me.lblAddress2)
        Me.gbAddress.Controls.Add(Me.lblCity2)
        Me.gbAddress.Controls.Add(Me.lblRegion2)
        Me.gbAddress.Controls.Add(Me.lblPostIndex2)
        Me.gbAddress.Controls.Add(Me.txtAddress1)
        Me.gbAddress.Controls.Add(Me.txtCity1)
        Me.gbAddress.Controls.Add(Me.cbRegion1)
        Me.gbAddress.Controls.Add(Me.txtPostIndex1)
        Me.gbAddress.Controls.Add(Me.lnkCopyFullAddress)
        Me.gbAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbAddress.Location = New System.Drawing.Point(6, 81)
        Me.gbAddress.Name = "gbAddress"
        Me.gbAddress.Size = New System.Drawing.Size(598, 144)
        Me.gbAddress.TabIndex = 8
        Me.gbAddress.TabStop = False
        Me.gbAddress.Text = "Адрес местонахождения"
        '
        'lblAddress2
        '
        Me.lblAddress2.AutoSize = True
        Me.lblAddress2.Location = New System.Drawing.Point(54, 94)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(83, 13)
        Me.lblAddress2.TabIndex = 27
        Me.lblAddress2.Text = "Адрес (улица):"
        '
        'lblCity2
        '
        Me.lblCity2.AutoSize = True
        Me.lblCity2.Location = New System.Drawing.Point(31, 70)
        Me.lblCity2.Name = "lblCity2"
        Me.lblCity2.Size = New System.Drawing.Size(106, 13)
        Me.lblCity2.TabIndex = 26
        Me.lblCity2.Text = "Населенный пункт:"
        '
        'lblRegion2
        '
        Me.lblRegion2.AutoSize = True
        Me.lblRegion2.Location = New System.Drawing.Point(28, 46)
        Me.lblRegion2.Name = "lblRegion2"
        Me.lblRegion2.Size = New System.Drawing.Size(109, 13)
        Me.lblRegion2.TabIndex = 25
        Me.lblRegion2.Text = "Субъект РФ, район:"
        '
        'lblPostIndex2
        '
        Me.lblPostIndex2.AutoSize = True
        Me.lblPostIndex2.Location = New System.Drawing.Point(89, 22)
        Me.lblPostIndex2.Name = "lblPostIndex2"
        Me.lblPostIndex2.Size = New System.Drawing.Size(48, 13)
        Me.lblPostIndex2.TabIndex = 24
        Me.lblPostIndex2.Text = "Индекс:"
        '
        'txtAddress1
        '
        Me.txtAddress1.Location = New System.Drawing.Point(143, 91)
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.Size = New System.Drawing.Size(428, 21)
        Me.txtAddress1.TabIndex = 23
        '
        'txtCity1
        '
        Me.txtCity1.Location = New System.Drawing.Point(143, 67)
        Me.txtCity1.Name = "txtCity1"
        Me.txtCity1.Size = New System.Drawing.Size(428, 21)
        Me.txtCity1.TabIndex = 22
        '
        'cbRegion1
        '
        Me.cbRegion1.FormattingEnabled = True
        Me.cbRegion1.Location = New System.Drawing.Point(143, 43)
        Me.cbRegion1.Name = "cbRegion1"
        Me.cbRegion1.Size = New System.Drawing.Size(428, 21)
        Me.cbRegion1.TabIndex = 21
        '
        'txtPostIndex1
        '
        Me.txtPostIndex1.Location = New System.Drawing.Point(143, 19)
        Me.txtPostIndex1.MaxLength = 6
        Me.txtPostIndex1.Name = "txtPostIndex1"
        Me.txtPostIndex1.Size = New System.Drawing.Size(100, 21)
        Me.txtPostIndex1.TabIndex = 20
        '
        'lnkCopyFullAddress
        '
        Me.lnkCopyFullAddress.AutoSize = True
        Me.lnkCopyFullAddress.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkCopyFullAddress.Location = New System.Drawing.Point(423, 115)
        Me.lnkCopyFullAddress.Name = "lnkCopyFullAddress"
        Me.lnkCopyFullAddress.Size = New System.Drawing.Size(148, 13)
        Me.lnkCopyFullAddress.TabIndex = 19
        Me.lnkCopyFullAddress.TabStop = True
        Me.lnkCopyFullAddress.Text = "Скопировать полный адрес"
        '
        'FormBuildingProps
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(626, 310)
        Me.Controls.Add(Me.tbTabs)
        Me.Controls.Add(Me.pnlCommon)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBuildingProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства объекта строительства"
        Me.pnlCommon.ResumeLayout(False)
        Me.tbTabs.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.gbAddress.ResumeLayout(False)
        Me.gbAddress.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlCommon As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tpValidation As System.Windows.Forms.ToolTip
    Friend WithEvents tbTabs As System.Windows.Forms.TabControl
    Friend WithEvents tpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents tbNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents gbAddress As System.Windows.Forms.GroupBox
    Friend WithEvents lblAddress2 As System.Windows.Forms.Label
    Friend WithEvents lblCity2 As System.Windows.Forms.Label
    Friend WithEvents lblRegion2 As System.Windows.Forms.Label
    Friend WithEvents lblPostIndex2 As System.Windows.Forms.Label
    Friend WithEvents txtAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCity1 As System.Windows.Forms.TextBox
    Friend WithEvents cbRegion1 As System.Windows.Forms.ComboBox
    Friend WithEvents txtPostIndex1 As System.Windows.Forms.TextBox
    Friend WithEvents lnkCopyFullAddress As System.Windows.Forms.LinkLabel
End Class
End Namespace
