Namespace CreditorClaims
Partial Class ItemGroupPropertyForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tpageMain As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxAssetGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxTypeAssert As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pvTypeAsset As OBVEVO.Common.PointValidate
    Friend WithEvents pvAssetGroup As OBVEVO.Common.PointValidate

    'Является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте форму конструктора Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.panMain = New System.Windows.Forms.Panel
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tpageMain = New System.Windows.Forms.TabPage
        Me.ComboBoxAssetGroup = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtGroupName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBoxTypeAssert = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pvTypeAsset = New OBVEVO.Common.PointValidate
        Me.pvAssetGroup = New OBVEVO.Common.PointValidate
        Me.panMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tpageMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(476, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(368, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 4
        Me.btnOk.Text = "ОК"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnOk)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 148)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(578, 36)
        Me.panMain.TabIndex = 18
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tpageMain)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(578, 144)
        Me.tabMain.TabIndex = 20
        Me.tabMain.Visible = False
        '
        'tpageMain
        '
        Me.tpageMain.Controls.Add(Me.pvAssetGroup)
        Me.tpageMain.Controls.Add(Me.pvTypeAsset)
        Me.tpageMain.Controls.Add(Me.ComboBoxAssetGroup)
        Me.tpageMain.Controls.Add(Me.Label4)
        Me.tpageMain.Controls.Add(Me.txtGroupName)
        Me.tpageMain.Controls.Add(Me.Label2)
        Me.tpageMain.Controls.Add(Me.ComboBoxTypeAssert)
        Me.tpageMain.Controls.Add(Me.Label1)
        Me.tpageMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tpageMain.Location = New System.Drawing.Point(4, 24)
        Me.tpageMain.Name = "tpageMain"
        Me.tpageMain.Size = New System.Drawing.Size(570, 116)
        Me.tpageMain.TabIndex = 0
        Me.tpageMain.Text = " Общие "
        '
        'ComboBoxAssetGroup
        '
        Me.ComboBoxAssetGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxAssetGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAssetGroup.Enabled = False
        Me.ComboBoxAssetGroup.ItemHeight = 13
        Me.ComboBoxAssetGroup.Location = New System.Drawing.Point(160, 50)
        Me.ComboBoxAssetGroup.Name = "ComboBoxAssetGroup"
        Me.ComboBoxAssetGroup.Size = New System.Drawing.Size(400, 21)
        Me.ComboBoxAssetGroup.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(4, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(148, 24)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Агрегированная строка баланса:"
        '
        'txtGroupName
        '
        Me.txtGroupName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGroupName.Location = New System.Drawing.Point(160, 84)
        Me.txtGroupName.Name = "txtGroupName"
        Me.txtGroupName.Size = New System.Drawing.Size(400, 21)
        Me.txtGroupName.TabIndex = 3
        Me.txtGroupName.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(4, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 17)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Название группы"
        '
        'ComboBoxTypeAssert
        '
        Me.ComboBoxTypeAssert.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxTypeAssert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTypeAssert.Location = New System.Drawing.Point(160, 16)
        Me.ComboBoxTypeAssert.Name = "ComboBoxTypeAssert"
        Me.ComboBoxTypeAssert.Size = New System.Drawing.Size(400, 21)
        Me.ComboBoxTypeAssert.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(4, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 17)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Тип активов"
        '
        'pvTypeAsset
        '
        Me.pvTypeAsset.Location = New System.Drawing.Point(148, 19)
        Me.pvTypeAsset.Name = "pvTypeAsset"
        Me.pvTypeAsset.Size = New System.Drawing.Size(11, 14)
        Me.pvTypeAsset.TabIndex = 75
        Me.pvTypeAsset.Visible = False
        '
        'pvAssetGroup
        '
        Me.pvAssetGroup.Location = New System.Drawing.Point(148, 52)
        Me.pvAssetGroup.Name = "pvAssetGroup"
        Me.pvAssetGroup.Size = New System.Drawing.Size(11, 14)
        Me.pvAssetGroup.TabIndex = 76
        Me.pvAssetGroup.Visible = False
        '
        'ItemGroupProperty
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(586, 188)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.DockPadding.All = 4
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ItemGroupProperty"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства группы — Новая группа"
        Me.panMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tpageMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
