Namespace CreditorClaims
Partial Class CurrentClaimsRegistryForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents gbCreditor As System.Windows.Forms.GroupBox
    Friend WithEvents cbOnlySelectedCreditor As System.Windows.Forms.CheckBox
    Friend WithEvents linkCreditor As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox

#Region " Windows Form Designer generated code "

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chbOnlyNotPayedClaims As System.Windows.Forms.CheckBox
    Friend WithEvents gbAwardLines As System.Windows.Forms.GroupBox
    Friend WithEvents gbClaimEmergence As System.Windows.Forms.GroupBox
    Friend WithEvents rbSeparateAwardLines As System.Windows.Forms.RadioButton
    Friend WithEvents rbGroupAward As System.Windows.Forms.RadioButton
    Friend WithEvents rbClaimProcedure As System.Windows.Forms.RadioButton
    Friend WithEvents rbClaimDate As System.Windows.Forms.RadioButton
    Friend WithEvents rbClaimProcedureAndDate As System.Windows.Forms.RadioButton
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее модификации используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chbOnlyNotPayedClaims = New System.Windows.Forms.CheckBox()
        Me.gbAwardLines = New System.Windows.Forms.GroupBox()
        Me.rbSeparateAwardLines = New System.Windows.Forms.RadioButton()
        Me.rbGroupAward = New System.Windows.Forms.RadioButton()
        Me.gbClaimEmergence = New System.Windows.Forms.GroupBox()
        Me.rbClaimProcedureAndDate = New System.Windows.Forms.RadioButton()
        Me.rbClaimProcedure = New System.Windows.Forms.RadioButton()
        Me.rbClaimDate = New System.Windows.Forms.RadioButton()
        Me.gbCreditor = New System.Windows.Forms.GroupBox()
        Me.lblCreditor = New System.Windows.Forms.Label()
        Me.linkCreditor = New OBVEVO.UIBase.UCObjectPicker()
        Me.cbOnlySelectedCreditor = New System.Windows.Forms.CheckBox()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Panel1.SuspendLayout()
        Me.gbAwardLines.SuspendLayout()
        Me.gbClaimEmergence.SuspendLayout()
        Me.gbCreditor.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(207, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 220
        Me.btnOk.Text = "Печать"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(307, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 220
        Me.btnCancel.Text = "Отмена"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(8, 313)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(406, 30)
        Me.Panel1.TabIndex = 200
        '
        'chbOnlyNotPayedClaims
        '
        Me.chbOnlyNotPayedClaims.AutoSize = True
        Me.chbOnlyNotPayedClaims.Checked = True
        Me.chbOnlyNotPayedClaims.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbOnlyNotPayedClaims.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbOnlyNotPayedClaims.Location = New System.Drawing.Point(10, 20)
        Me.chbOnlyNotPayedClaims.Name = "chbOnlyNotPayedClaims"
        Me.chbOnlyNotPayedClaims.Size = New System.Drawing.Size(294, 18)
        Me.chbOnlyNotPayedClaims.TabIndex = 201
        Me.chbOnlyNotPayedClaims.Text = "Печатать только неудовлетворённые требования"
        Me.chbOnlyNotPayedClaims.UseVisualStyleBackColor = True
        '
        'gbAwardLines
        '
        Me.gbAwardLines.Controls.Add(Me.rbSeparateAwardLines)
        Me.gbAwardLines.Controls.Add(Me.rbGroupAward)
        Me.gbAwardLines.Location = New System.Drawing.Point(10, 44)
        Me.gbAwardLines.Name = "gbAwardLines"
        Me.gbAwardLines.Size = New System.Drawing.Size(379, 68)
        Me.gbAwardLines.TabIndex = 202
        Me.gbAwardLines.TabStop = False
        Me.gbAwardLines.Text = "Отображение вознаграждений АУ"
        '
        'rbSeparateAwardLines
        '
        Me.rbSeparateAwardLines.AutoSize = True
        Me.rbSeparateAwardLines.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSeparateAwardLines.Location = New System.Drawing.Point(6, 43)
        Me.rbSeparateAwardLines.Name = "rbSeparateAwardLines"
        Me.rbSeparateAwardLines.Size = New System.Drawing.Size(151, 18)
        Me.rbSeparateAwardLines.TabIndex = 1
        Me.rbSeparateAwardLines.Text = "Отображать построчно"
        Me.rbSeparateAwardLines.UseVisualStyleBackColor = True
        '
        'rbGroupAward
        '
        Me.rbGroupAward.Checked = True
        Me.rbGroupAward.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbGroupAward.Location = New System.Drawing.Point(6, 20)
        Me.rbGroupAward.Name = "rbGroupAward"
        Me.rbGroupAward.Size = New System.Drawing.Size(127, 17)
        Me.rbGroupAward.TabIndex = 0
        Me.rbGroupAward.TabStop = True
        Me.rbGroupAward.Text = "Объединять строки"
        Me.rbGroupAward.UseVisualStyleBackColor = True
        '
        'gbClaimEmergence
        '
        Me.gbClaimEmergence.Controls.Add(Me.rbClaimProcedureAndDate)
        Me.gbClaimEmergence.Controls.Add(Me.rbClaimProcedure)
        Me.gbClaimEmergence.Controls.Add(Me.rbClaimDate)
        Me.gbClaimEmergence.Location = New System.Drawing.Point(10, 120)
        Me.gbClaimEmergence.Name = "gbClaimEmergence"
        Me.gbClaimEmergence.Size = New System.Drawing.Size(379, 93)
        Me.gbClaimEmergence.TabIndex = 203
        Me.gbClaimEmergence.TabStop = False
        Me.gbClaimEmergence.Text = "Отображение возникновения обязательств"
        '
        'rbClaimProcedureAndDate
        '
        Me.rbClaimProcedureAndDate.AutoSize = True
        Me.rbClaimProcedureAndDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClaimProcedureAndDate.Location = New System.Drawing.Point(5, 66)
        Me.rbClaimProcedureAndDate.Name = "rbClaimProcedureAndDate"
        Me.rbClaimProcedureAndDate.Size = New System.Drawing.Size(102, 18)
        Me.rbClaimProcedureAndDate.TabIndex = 4
        Me.rbClaimProcedureAndDate.Text = "Оба варианта"
        Me.rbClaimProcedureAndDate.UseVisualStyleBackColor = True
        '
        'rbClaimProcedure
        '
        Me.rbClaimProcedure.AutoSize = True
        Me.rbClaimProcedure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClaimProcedure.Location = New System.Drawing.Point(6, 43)
        Me.rbClaimProcedure.Name = "rbClaimProcedure"
        Me.rbClaimProcedure.Size = New System.Drawing.Size(302, 18)
        Me.rbClaimProcedure.TabIndex = 3
        Me.rbClaimProcedure.Text = "Процедура, в ходе которой возникло обязательство"
        Me.rbClaimProcedure.UseVisualStyleBackColor = True
        '
        'rbClaimDate
        '
        Me.rbClaimDate.AutoSize = True
        Me.rbClaimDate.Checked = True
        Me.rbClaimDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbClaimDate.Location = New System.Drawing.Point(6, 20)
        Me.rbClaimDate.Name = "rbClaimDate"
        Me.rbClaimDate.Size = New System.Drawing.Size(137, 18)
        Me.rbClaimDate.TabIndex = 2
        Me.rbClaimDate.TabStop = True
        Me.rbClaimDate.Text = "Дата возникновения"
        Me.rbClaimDate.UseVisualStyleBackColor = True
        '
        'gbCreditor
        '
        Me.gbCreditor.Controls.Add(Me.lblCreditor)
        Me.gbCreditor.Controls.Add(Me.linkCreditor)
        Me.gbCreditor.Controls.Add(Me.cbOnlySelectedCreditor)
        Me.gbCreditor.Location = New System.Drawing.Point(11, 224)
        Me.gbCreditor.Name = "gbCreditor"
        Me.gbCreditor.Size = New System.Drawing.Size(400, 80)
        Me.gbCreditor.TabIndex = 204
        Me.gbCreditor.TabStop = False
        '
        'lblCreditor
        '
        Me.lblCreditor.AutoSize = True
        Me.lblCreditor.Enabled = False
        Me.lblCreditor.Location = New System.Drawing.Point(10, 32)
        Me.lblCreditor.Name = "lblCreditor"
        Me.lblCreditor.Size = New System.Drawing.Size(61, 13)
        Me.lblCreditor.TabIndex = 2
        Me.lblCreditor.Text = "Кредитор:"
        '
        'linkCreditor
        '
        Me.linkCreditor.BackColor = System.Drawing.Color.Transparent
        Me.linkCreditor.Enabled = False
        Me.linkCreditor.Location = New System.Drawing.Point(10, 50)
        Me.linkCreditor.Margin = New System.Windows.Forms.Padding(2)
        Me.linkCreditor.Name = "linkCreditor"
        Me.linkCreditor.Size = New System.Drawing.Size(387, 21)
        Me.linkCreditor.TabIndex = 1
        '
        'cbOnlySelectedCreditor
        '
        Me.cbOnlySelectedCreditor.AutoSize = True
        Me.cbOnlySelectedCreditor.Location = New System.Drawing.Point(10, 12)
        Me.cbOnlySelectedCreditor.Name = "cbOnlySelectedCreditor"
        Me.cbOnlySelectedCreditor.Size = New System.Drawing.Size(238, 17)
        Me.cbOnlySelectedCreditor.TabIndex = 0
        Me.cbOnlySelectedCreditor.Text = "Выписка из реестра текущих требований"
        Me.cbOnlySelectedCreditor.UseVisualStyleBackColor = True
        '
        'gbMain
        '
        Me.gbMain.Controls.Add(Me.chbOnlyNotPayedClaims)
        Me.gbMain.Controls.Add(Me.gbAwardLines)
        Me.gbMain.Controls.Add(Me.gbClaimEmergence)
        Me.gbMain.Location = New System.Drawing.Point(11, 5)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(400, 223)
        Me.gbMain.TabIndex = 205
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Форма реестра текущих требований"
        '
        'FormRegistryCurrentParam
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(422, 351)
        Me.Controls.Add(Me.gbCreditor)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRegistryCurrentParam"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Формирование реестра текущих требований"
        Me.Panel1.ResumeLayout(False)
        Me.gbAwardLines.ResumeLayout(False)
        Me.gbAwardLines.PerformLayout()
        Me.gbClaimEmergence.ResumeLayout(False)
        Me.gbClaimEmergence.PerformLayout()
        Me.gbCreditor.ResumeLayout(False)
        Me.gbCreditor.PerformLayout()
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
