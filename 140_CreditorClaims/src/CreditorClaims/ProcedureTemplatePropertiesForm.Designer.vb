Namespace CreditorClaims
Partial Class ProcedureTemplatePropertiesForm
    Inherits System.Windows.Forms.Form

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

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ProcedureTemplatePropertiesForm))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtFullName = New System.Windows.Forms.TextBox()
        Me.txtShortName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.pbProcedure = New System.Windows.Forms.PictureBox()
        Me.txtParentName = New System.Windows.Forms.TextBox()
        Me.lblParent = New System.Windows.Forms.Label()
        Me.lblShowDeptors = New System.Windows.Forms.Label()
        Me.lbShowDeptors = New System.Windows.Forms.ListBox()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(526, 418)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(422, 418)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'txtFullName
        '
        Me.txtFullName.Location = New System.Drawing.Point(117, 68)
        Me.txtFullName.MaxLength = 255
        Me.txtFullName.Name = "txtFullName"
        Me.txtFullName.Size = New System.Drawing.Size(503, 21)
        Me.txtFullName.TabIndex = 0
        Me.txtFullName.Text = ""
        Me.txtFullName.WordWrap = False
        '
        'txtShortName
        '
        Me.txtShortName.Location = New System.Drawing.Point(117, 108)
        Me.txtShortName.MaxLength = 25
        Me.txtShortName.Name = "txtShortName"
        Me.txtShortName.Size = New System.Drawing.Size(503, 21)
        Me.txtShortName.TabIndex = 1
        Me.txtShortName.Text = ""
        Me.txtShortName.WordWrap = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(117, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 17)
        Me.Label3.TabIndex = 124
        Me.Label3.Text = "Наименование: "
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblName.Location = New System.Drawing.Point(117, 92)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(182, 17)
        Me.lblName.TabIndex = 126
        Me.lblName.Text = "Сокращенное наименование: "
        '
        'pbProcedure
        '
        Me.pbProcedure.Image = CType(resources.GetObject("pbProcedure.Image"), System.Drawing.Image)
        Me.pbProcedure.Location = New System.Drawing.Point(8, 20)
        Me.pbProcedure.Name = "pbProcedure"
        Me.pbProcedure.Size = New System.Drawing.Size(96, 96)
        Me.pbProcedure.TabIndex = 130
        Me.pbProcedure.TabStop = False
        '
        'txtParentName
        '
        Me.txtParentName.Location = New System.Drawing.Point(117, 24)
        Me.txtParentName.MaxLength = 255
        Me.txtParentName.Name = "txtParentName"
        Me.txtParentName.ReadOnly = True
        Me.txtParentName.Size = New System.Drawing.Size(503, 21)
        Me.txtParentName.TabIndex = 0
        Me.txtParentName.TabStop = False
        Me.txtParentName.Text = ""
        Me.txtParentName.WordWrap = False
        '
        'lblParent
        '
        Me.lblParent.AutoSize = True
        Me.lblParent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblParent.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblParent.Location = New System.Drawing.Point(115, 7)
        Me.lblParent.Name = "lblParent"
        Me.lblParent.Size = New System.Drawing.Size(126, 17)
        Me.lblParent.TabIndex = 133
        Me.lblParent.Text = "Базовая процедура: "
        Me.lblParent.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblShowDeptors
        '
        Me.lblShowDeptors.AutoSize = True
        Me.lblShowDeptors.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblShowDeptors.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShowDeptors.Location = New System.Drawing.Point(5, 138)
        Me.lblShowDeptors.Name = "lblShowDeptors"
        Me.lblShowDeptors.Size = New System.Drawing.Size(68, 17)
        Me.lblShowDeptors.TabIndex = 140
        Me.lblShowDeptors.Text = "Пояснения: "
        '
        'lbShowDeptors
        '
        Me.lbShowDeptors.BackColor = System.Drawing.SystemColors.Control
        Me.lbShowDeptors.Location = New System.Drawing.Point(5, 156)
        Me.lbShowDeptors.Name = "lbShowDeptors"
        Me.lbShowDeptors.Size = New System.Drawing.Size(615, 251)
        Me.lbShowDeptors.TabIndex = 141
        Me.lbShowDeptors.TabStop = False
        '
        'ProcedureTemplatePropertiesForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(626, 451)
        Me.Controls.Add(Me.lbShowDeptors)
        Me.Controls.Add(Me.lblShowDeptors)
        Me.Controls.Add(Me.txtParentName)
        Me.Controls.Add(Me.lblParent)
        Me.Controls.Add(Me.pbProcedure)
        Me.Controls.Add(Me.txtFullName)
        Me.Controls.Add(Me.txtShortName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProcTplProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства шаблона процедуры"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtFullName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents pbProcedure As System.Windows.Forms.PictureBox
    Friend WithEvents txtShortName As System.Windows.Forms.TextBox
    Friend WithEvents txtParentName As System.Windows.Forms.TextBox
    Friend WithEvents lblParent As System.Windows.Forms.Label
    Friend WithEvents lbShowDeptors As System.Windows.Forms.ListBox
    Friend WithEvents lblShowDeptors As System.Windows.Forms.Label
End Class
End Namespace
