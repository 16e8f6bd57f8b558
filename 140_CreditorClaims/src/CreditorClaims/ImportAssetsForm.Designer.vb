Namespace CreditorClaims
Partial Class ImportAssetsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPath As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSelectPath As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxAssetGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxDocumentType As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.panMain = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxPath = New System.Windows.Forms.TextBox
        Me.ButtonSelectPath = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBoxAssetGroup = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ComboBoxDocumentType = New System.Windows.Forms.ComboBox
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(0, 226)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(598, 44)
        Me.panMain.TabIndex = 100
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(453, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(134, 29)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Enabled = False
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(307, 6)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(134, 29)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "ОК"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(260, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Файл с данными инвентаризации:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxPath
        '
        Me.TextBoxPath.Location = New System.Drawing.Point(32, 108)
        Me.TextBoxPath.Name = "TextBoxPath"
        Me.TextBoxPath.ReadOnly = True
        Me.TextBoxPath.Size = New System.Drawing.Size(420, 24)
        Me.TextBoxPath.TabIndex = 5
        Me.TextBoxPath.Text = ""
        '
        'ButtonSelectPath
        '
        Me.ButtonSelectPath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSelectPath.Location = New System.Drawing.Point(456, 108)
        Me.ButtonSelectPath.Name = "ButtonSelectPath"
        Me.ButtonSelectPath.Size = New System.Drawing.Size(108, 28)
        Me.ButtonSelectPath.TabIndex = 6
        Me.ButtonSelectPath.Text = "Выбрать…"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 156)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(407, 20)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Импортировать в группу объектов конкурсной массы:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxAssetGroup
        '
        Me.ComboBoxAssetGroup.Enabled = False
        Me.ComboBoxAssetGroup.Location = New System.Drawing.Point(32, 176)
        Me.ComboBoxAssetGroup.MaxLength = 255
        Me.ComboBoxAssetGroup.Name = "ComboBoxAssetGroup"
        Me.ComboBoxAssetGroup.Size = New System.Drawing.Size(532, 25)
        Me.ComboBoxAssetGroup.TabIndex = 103
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(32, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(345, 20)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "Форма инвентаризационного акта или описи:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxDocumentType
        '
        Me.ComboBoxDocumentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDocumentType.Location = New System.Drawing.Point(32, 44)
        Me.ComboBoxDocumentType.Name = "ComboBoxDocumentType"
        Me.ComboBoxDocumentType.Size = New System.Drawing.Size(532, 25)
        Me.ComboBoxDocumentType.TabIndex = 105
        '
        'FormImportAssets
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(598, 270)
        Me.Controls.Add(Me.ComboBoxDocumentType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComboBoxAssetGroup)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonSelectPath)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImportAssets"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт конкурсной массы"
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
