Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpouseSelectForm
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
        Me.pnlSpouseListContainer = New System.Windows.Forms.Panel()
        Me.lblSelectSpouse = New System.Windows.Forms.Label()
        Me.lstSpouseList = New System.Windows.Forms.ListBox()
        Me.pnlSpouseSelectButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSelectSpouse = New System.Windows.Forms.Button()
        Me.pnlSpouseListContainer.SuspendLayout()
        Me.pnlSpouseSelectButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSpouseListContainer
        '
        Me.pnlSpouseListContainer.Controls.Add(Me.lblSelectSpouse)
        Me.pnlSpouseListContainer.Controls.Add(Me.lstSpouseList)
        Me.pnlSpouseListContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSpouseListContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlSpouseListContainer.Name = "pnlSpouseListContainer"
        Me.pnlSpouseListContainer.Size = New System.Drawing.Size(443, 234)
        Me.pnlSpouseListContainer.TabIndex = 0
        '
        'lblSelectSpouse
        '
        Me.lblSelectSpouse.AutoSize = True
        Me.lblSelectSpouse.Location = New System.Drawing.Point(11, 11)
        Me.lblSelectSpouse.Name = "lblSelectSpouse"
        Me.lblSelectSpouse.Size = New System.Drawing.Size(104, 13)
        Me.lblSelectSpouse.TabIndex = 1
        Me.lblSelectSpouse.Text = "Выберите супруга:"
        '
        'lstSpouseList
        '
        Me.lstSpouseList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSpouseList.FormattingEnabled = True
        Me.lstSpouseList.Location = New System.Drawing.Point(9, 29)
        Me.lstSpouseList.Name = "lstSpouseList"
        Me.lstSpouseList.Size = New System.Drawing.Size(427, 160)
        Me.lstSpouseList.TabIndex = 0
        '
        'pnlSpouseSelectButtons
        '
        Me.pnlSpouseSelectButtons.Controls.Add(Me.btnCancel)
        Me.pnlSpouseSelectButtons.Controls.Add(Me.btnSelectSpouse)
        Me.pnlSpouseSelectButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSpouseSelectButtons.Location = New System.Drawing.Point(0, 193)
        Me.pnlSpouseSelectButtons.Name = "pnlSpouseSelectButtons"
        Me.pnlSpouseSelectButtons.Size = New System.Drawing.Size(443, 41)
        Me.pnlSpouseSelectButtons.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(360, 9)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSelectSpouse
        '
        Me.btnSelectSpouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectSpouse.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSelectSpouse.Location = New System.Drawing.Point(279, 9)
        Me.btnSelectSpouse.Name = "btnSelectSpouse"
        Me.btnSelectSpouse.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectSpouse.TabIndex = 0
        Me.btnSelectSpouse.Text = "Выбрать"
        Me.btnSelectSpouse.UseVisualStyleBackColor = True
        '
        'FormSpouseSelect
        '
        Me.AcceptButton = Me.btnSelectSpouse
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(443, 234)
        Me.Controls.Add(Me.pnlSpouseSelectButtons)
        Me.Controls.Add(Me.pnlSpouseListContainer)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSpouseSelect"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Выбор супруга"
        Me.pnlSpouseListContainer.ResumeLayout(False)
        Me.pnlSpouseListContainer.PerformLayout()
        Me.pnlSpouseSelectButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlSpouseListContainer As System.Windows.Forms.Panel
    Friend WithEvents pnlSpouseSelectButtons As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSelectSpouse As System.Windows.Forms.Button
    Friend WithEvents lstSpouseList As System.Windows.Forms.ListBox
    Friend WithEvents lblSelectSpouse As System.Windows.Forms.Label
End Class
End Namespace
