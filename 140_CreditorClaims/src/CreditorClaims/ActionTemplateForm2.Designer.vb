Namespace CreditorClaims
Partial Class ActionTemplateForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents tabRecommendation As System.Windows.Forms.TabPage
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pvDocs As OBVEVO.Common.PointValidate
    Friend WithEvents txtPeriod As System.Windows.Forms.TextBox
    Friend WithEvents rbNotDefine As System.Windows.Forms.RadioButton
    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents cmbDocs As System.Windows.Forms.ComboBox
    Friend WithEvents rbDate As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPriority As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents txtRecommendations As System.Windows.Forms.TextBox
    Friend WithEvents rbManual As System.Windows.Forms.RadioButton
    Friend WithEvents txtDeadline_Desc As System.Windows.Forms.TextBox
    Friend WithEvents TabDocument As System.Windows.Forms.TabPage
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents DocumentsList As ActionDocumentList
    Friend WithEvents Label4 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActionTemplateForm2))
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabProps = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDeadline_Desc = New System.Windows.Forms.TextBox
        Me.rbManual = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.pvDocs = New OBVEVO.Common.PointValidate
        Me.txtPeriod = New System.Windows.Forms.TextBox
        Me.rbNotDefine = New System.Windows.Forms.RadioButton
        Me.lblDay = New System.Windows.Forms.Label
        Me.cmbDocs = New System.Windows.Forms.ComboBox
        Me.rbDate = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPriority = New System.Windows.Forms.TextBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.tabRecommendation = New System.Windows.Forms.TabPage
        Me.txtRecommendations = New System.Windows.Forms.TextBox
        Me.TabDocument = New System.Windows.Forms.TabPage
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.DocumentsList = New ActionDocumentList
        Me.tabProps.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.tabRecommendation.SuspendLayout()
        Me.TabDocument.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'tabProps
        '
        Me.tabProps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabProps.Controls.Add(Me.tabGeneral)
        Me.tabProps.Controls.Add(Me.tabRecommendation)
        Me.tabProps.Controls.Add(Me.TabDocument)
        Me.tabProps.ItemSize = New System.Drawing.Size(0, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(616, 442)
        Me.tabProps.TabIndex = 0
        Me.tabProps.Visible = False
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.Panel8)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(608, 414)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = " Общие "
        '
        'Panel8
        '
        Me.Panel8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.Controls.Add(Me.Label4)
        Me.Panel8.Controls.Add(Me.txtDeadline_Desc)
        Me.Panel8.Controls.Add(Me.rbManual)
        Me.Panel8.Controls.Add(Me.Label5)
        Me.Panel8.Controls.Add(Me.pvDocs)
        Me.Panel8.Controls.Add(Me.txtPeriod)
        Me.Panel8.Controls.Add(Me.rbNotDefine)
        Me.Panel8.Controls.Add(Me.lblDay)
        Me.Panel8.Controls.Add(Me.cmbDocs)
        Me.Panel8.Controls.Add(Me.rbDate)
        Me.Panel8.Controls.Add(Me.Label3)
        Me.Panel8.Controls.Add(Me.txtPriority)
        Me.Panel8.Controls.Add(Me.txtDescription)
        Me.Panel8.Controls.Add(Me.Label2)
        Me.Panel8.Controls.Add(Me.Label1)
        Me.Panel8.Controls.Add(Me.txtName)
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel8.Size = New System.Drawing.Size(608, 414)
        Me.Panel8.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(141, 383)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 13)
        Me.Label4.TabIndex = 129
        Me.Label4.Text = "Описание события:"
        '
        'txtDeadline_Desc
        '
        Me.txtDeadline_Desc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDeadline_Desc.Location = New System.Drawing.Point(253, 380)
        Me.txtDeadline_Desc.Name = "txtDeadline_Desc"
        Me.txtDeadline_Desc.Size = New System.Drawing.Size(350, 21)
        Me.txtDeadline_Desc.TabIndex = 128
        '
        'rbManual
        '
        Me.rbManual.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManual.Location = New System.Drawing.Point(73, 360)
        Me.rbManual.Name = "rbManual"
        Me.rbManual.Size = New System.Drawing.Size(167, 20)
        Me.rbManual.TabIndex = 127
        Me.rbManual.Text = "Указывается пользователем"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(7, 307)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 126
        Me.Label5.Text = "Срок/Дата"&Global.Microsoft.VisualBasic.ChrW(58)&" "
        '
        'pvDocs
        '
        Me.pvDocs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pvDocs.Location = New System.Drawing.Point(240, 335)
        Me.pvDocs.Name = "pvDocs"
        Me.pvDocs.Size = New System.Drawing.Size(11, 14)
        Me.pvDocs.TabIndex = 125
        Me.pvDocs.Visible = False
        '
        'txtPeriod
        '
        Me.txtPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPeriod.Location = New System.Drawing.Point(151, 332)
        Me.txtPeriod.Name = "txtPeriod"
        Me.txtPeriod.Size = New System.Drawing.Size(52, 21)
        Me.txtPeriod.TabIndex = 5
        Me.txtPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbNotDefine
        '
        Me.rbNotDefine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbNotDefine.Checked = True
        Me.rbNotDefine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbNotDefine.Location = New System.Drawing.Point(73, 304)
        Me.rbNotDefine.Name = "rbNotDefine"
        Me.rbNotDefine.Size = New System.Drawing.Size(104, 20)
        Me.rbNotDefine.TabIndex = 3
        Me.rbNotDefine.TabStop = True
        Me.rbNotDefine.Text = "Не определена"
        '
        'lblDay
        '
        Me.lblDay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDay.Location = New System.Drawing.Point(209, 335)
        Me.lblDay.Name = "lblDay"
        Me.lblDay.Size = New System.Drawing.Size(28, 17)
        Me.lblDay.TabIndex = 124
        Me.lblDay.Text = "дней"
        '
        'cmbDocs
        '
        Me.cmbDocs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDocs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDocs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cmbDocs.ItemHeight = 13
        Me.cmbDocs.Location = New System.Drawing.Point(253, 331)
        Me.cmbDocs.Name = "cmbDocs"
        Me.cmbDocs.Size = New System.Drawing.Size(350, 21)
        Me.cmbDocs.TabIndex = 6
        '
        'rbDate
        '
        Me.rbDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDate.Location = New System.Drawing.Point(73, 332)
        Me.rbDate.Name = "rbDate"
        Me.rbDate.Size = New System.Drawing.Size(76, 20)
        Me.rbDate.TabIndex = 4
        Me.rbDate.Text = "В течение"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(466, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 17)
        Me.Label3.TabIndex = 123
        Me.Label3.Text = "Приоритет"&Global.Microsoft.VisualBasic.ChrW(58)&" "
        '
        'txtPriority
        '
        Me.txtPriority.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPriority.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtPriority.Location = New System.Drawing.Point(538, 14)
        Me.txtPriority.Name = "txtPriority"
        Me.txtPriority.Size = New System.Drawing.Size(64, 21)
        Me.txtPriority.TabIndex = 1
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.AcceptsTab = True
        Me.txtDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Location = New System.Drawing.Point(73, 46)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(530, 242)
        Me.txtDescription.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(7, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 122
        Me.Label2.Text = "Описание"&Global.Microsoft.VisualBasic.ChrW(58)&" "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 119
        Me.Label1.Text = "Название:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtName.Location = New System.Drawing.Point(73, 14)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(378, 21)
        Me.txtName.TabIndex = 0
        '
        'tabRecommendation
        '
        Me.tabRecommendation.Controls.Add(Me.txtRecommendations)
        Me.tabRecommendation.Location = New System.Drawing.Point(4, 24)
        Me.tabRecommendation.Name = "tabRecommendation"
        Me.tabRecommendation.Padding = New System.Windows.Forms.Padding(4)
        Me.tabRecommendation.Size = New System.Drawing.Size(608, 414)
        Me.tabRecommendation.TabIndex = 3
        Me.tabRecommendation.Text = " Рекомендации "
        Me.tabRecommendation.Visible = False
        '
        'txtRecommendations
        '
        Me.txtRecommendations.AcceptsReturn = True
        Me.txtRecommendations.AcceptsTab = True
        Me.txtRecommendations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecommendations.Location = New System.Drawing.Point(4, 4)
        Me.txtRecommendations.Multiline = True
        Me.txtRecommendations.Name = "txtRecommendations"
        Me.txtRecommendations.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRecommendations.Size = New System.Drawing.Size(600, 406)
        Me.txtRecommendations.TabIndex = 8
        '
        'TabDocument
        '
        Me.TabDocument.Controls.Add(Me.Panel9)
        Me.TabDocument.Location = New System.Drawing.Point(4, 24)
        Me.TabDocument.Name = "TabDocument"
        Me.TabDocument.Size = New System.Drawing.Size(608, 414)
        Me.TabDocument.TabIndex = 4
        Me.TabDocument.Text = "Сопроводительные документы"
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.DocumentsList)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(608, 414)
        Me.Panel9.TabIndex = 8
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 448)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(626, 40)
        Me.Panel1.TabIndex = 115
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(524, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(420, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 8
        Me.btnOk.Text = "ОК"
        '
        'DocumentsList
        '
        Me.DocumentsList.AutoScroll = True
        Me.DocumentsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentsList.Location = New System.Drawing.Point(0, 0)
        Me.DocumentsList.Name = "DocumentsList"
        Me.DocumentsList.Size = New System.Drawing.Size(608, 414)
        Me.DocumentsList.TabIndex = 7
        '
        'FormCustomActionProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(626, 488)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tabProps)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(436, 356)
        Me.Name = "FormCustomActionProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства мероприятия"
        Me.tabProps.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.tabRecommendation.ResumeLayout(False)
        Me.tabRecommendation.PerformLayout()
        Me.TabDocument.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
