Option Explicit On
Option Strict On
Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubsidiaryPersonsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panelWithButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.panel = New System.Windows.Forms.Panel()
        Me.linkSetDirectorName = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSubsidiarySum = New System.Windows.Forms.TextBox()
        Me.lblSubsidiarySum = New System.Windows.Forms.Label()
        Me.lblSubsidiaryPersons = New System.Windows.Forms.Label()
        Me.txtSubsidiaryPersons = New System.Windows.Forms.TextBox()
        Me.lblSubsidiaryDate = New System.Windows.Forms.Label()
        Me.dataPicker = New OBVEVO.Common.DatePicker()
        Me.txtSubsidiaryDate = New System.Windows.Forms.TextBox()
        Me.txtSubsidiaryResult = New System.Windows.Forms.TextBox()
        Me.lblSubsidiaryResult = New System.Windows.Forms.Label()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblWarningOldForm = New System.Windows.Forms.Label()
        Me.panelWithButtons.SuspendLayout()
        Me.panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelWithButtons
        '
        Me.panelWithButtons.Controls.Add(Me.btnCancel)
        Me.panelWithButtons.Controls.Add(Me.btnOK)
        Me.panelWithButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelWithButtons.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.panelWithButtons.Location = New System.Drawing.Point(4, 274)
        Me.panelWithButtons.Name = "panelWithButtons"
        Me.panelWithButtons.Size = New System.Drawing.Size(629, 36)
        Me.panelWithButtons.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(527, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(425, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "ОК"
        '
        'panel
        '
        Me.panel.Controls.Add(Me.lblWarningOldForm)
        Me.panel.Controls.Add(Me.linkSetDirectorName)
        Me.panel.Controls.Add(Me.Label2)
        Me.panel.Controls.Add(Me.txtSubsidiarySum)
        Me.panel.Controls.Add(Me.lblSubsidiarySum)
        Me.panel.Controls.Add(Me.lblSubsidiaryPersons)
        Me.panel.Controls.Add(Me.txtSubsidiaryPersons)
        Me.panel.Controls.Add(Me.lblSubsidiaryDate)
        Me.panel.Controls.Add(Me.dataPicker)
        Me.panel.Controls.Add(Me.txtSubsidiaryDate)
        Me.panel.Controls.Add(Me.txtSubsidiaryResult)
        Me.panel.Controls.Add(Me.lblSubsidiaryResult)
        Me.panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.panel.Location = New System.Drawing.Point(4, 4)
        Me.panel.Name = "panel"
        Me.panel.Size = New System.Drawing.Size(629, 270)
        Me.panel.TabIndex = 1
        '
        'linkSetDirectorName
        '
        Me.linkSetDirectorName.AutoSize = True
        Me.linkSetDirectorName.Location = New System.Drawing.Point(8, 85)
        Me.linkSetDirectorName.MaximumSize = New System.Drawing.Size(175, 0)
        Me.linkSetDirectorName.Name = "linkSetDirectorName"
        Me.linkSetDirectorName.Size = New System.Drawing.Size(166, 26)
        Me.linkSetDirectorName.TabIndex = 13
        Me.linkSetDirectorName.TabStop = True
        Me.linkSetDirectorName.Text = "Заполнить ФИО руководителя должника"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(305, 157)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "руб."
        '
        'txtSubsidiarySum
        '
        Me.txtSubsidiarySum.Location = New System.Drawing.Point(190, 154)
        Me.txtSubsidiarySum.Name = "txtSubsidiarySum"
        Me.txtSubsidiarySum.Size = New System.Drawing.Size(109, 21)
        Me.txtSubsidiarySum.TabIndex = 4
        Me.txtSubsidiarySum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSubsidiarySum
        '
        Me.lblSubsidiarySum.AutoSize = True
        Me.lblSubsidiarySum.Location = New System.Drawing.Point(8, 157)
        Me.lblSubsidiarySum.Name = "lblSubsidiarySum"
        Me.lblSubsidiarySum.Size = New System.Drawing.Size(105, 13)
        Me.lblSubsidiarySum.TabIndex = 0
        Me.lblSubsidiarySum.Text = "Сумма требований:"
        '
        'lblSubsidiaryPersons
        '
        Me.lblSubsidiaryPersons.Location = New System.Drawing.Point(8, 54)
        Me.lblSubsidiaryPersons.Name = "lblSubsidiaryPersons"
        Me.lblSubsidiaryPersons.Size = New System.Drawing.Size(174, 31)
        Me.lblSubsidiaryPersons.TabIndex = 0
        Me.lblSubsidiaryPersons.Text = "Лицо, привлеченное к субсидиарной ответственности:"
        '
        'txtSubsidiaryPersons
        '
        Me.txtSubsidiaryPersons.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubsidiaryPersons.Location = New System.Drawing.Point(190, 54)
        Me.txtSubsidiaryPersons.Multiline = True
        Me.txtSubsidiaryPersons.Name = "txtSubsidiaryPersons"
        Me.txtSubsidiaryPersons.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSubsidiaryPersons.Size = New System.Drawing.Size(433, 68)
        Me.txtSubsidiaryPersons.TabIndex = 1
        '
        'lblSubsidiaryDate
        '
        Me.lblSubsidiaryDate.AutoSize = True
        Me.lblSubsidiaryDate.Location = New System.Drawing.Point(8, 131)
        Me.lblSubsidiaryDate.Name = "lblSubsidiaryDate"
        Me.lblSubsidiaryDate.Size = New System.Drawing.Size(177, 13)
        Me.lblSubsidiaryDate.TabIndex = 0
        Me.lblSubsidiaryDate.Text = "Дата предъявления требований:"
        '
        'dataPicker
        '
        Me.dataPicker.DateFormat = OBVEVO.Common.Util.DateFormat.ddMMyyyy
        Me.dataPicker.Location = New System.Drawing.Point(305, 129)
        Me.dataPicker.Name = "dataPicker"
        Me.dataPicker.Size = New System.Drawing.Size(16, 16)
        Me.dataPicker.TabIndex = 3
        '
        'txtSubsidiaryDate
        '
        Me.txtSubsidiaryDate.Location = New System.Drawing.Point(190, 128)
        Me.txtSubsidiaryDate.Name = "txtSubsidiaryDate"
        Me.txtSubsidiaryDate.Size = New System.Drawing.Size(109, 21)
        Me.txtSubsidiaryDate.TabIndex = 2
        '
        'txtSubsidiaryResult
        '
        Me.txtSubsidiaryResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubsidiaryResult.Location = New System.Drawing.Point(190, 181)
        Me.txtSubsidiaryResult.Multiline = True
        Me.txtSubsidiaryResult.Name = "txtSubsidiaryResult"
        Me.txtSubsidiaryResult.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSubsidiaryResult.Size = New System.Drawing.Size(433, 83)
        Me.txtSubsidiaryResult.TabIndex = 5
        '
        'lblSubsidiaryResult
        '
        Me.lblSubsidiaryResult.AutoSize = True
        Me.lblSubsidiaryResult.Location = New System.Drawing.Point(8, 183)
        Me.lblSubsidiaryResult.Name = "lblSubsidiaryResult"
        Me.lblSubsidiaryResult.Size = New System.Drawing.Size(64, 13)
        Me.lblSubsidiaryResult.TabIndex = 0
        Me.lblSubsidiaryResult.Text = "Результат:"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'lblWarningOldForm
        '
        Me.lblWarningOldForm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningOldForm.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.lblWarningOldForm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblWarningOldForm.Location = New System.Drawing.Point(11, 4)
        Me.lblWarningOldForm.Name = "lblWarningOldForm"
        Me.lblWarningOldForm.Size = New System.Drawing.Size(612, 33)
        Me.lblWarningOldForm.TabIndex = 14
        Me.lblWarningOldForm.Text = "Вы редактируете привлечение, созданное в версиях LORDATEC ниже 3.16, рекомендуем созд" & _
    "ать текущее привлечение заново"
        '
        'FormManagerSubsidiaryProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(637, 314)
        Me.Controls.Add(Me.panel)
        Me.Controls.Add(Me.panelWithButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerSubsidiaryProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Сведения о привлечении третьих лиц к субсидиарной ответственности"
        Me.panelWithButtons.ResumeLayout(False)
        Me.panel.ResumeLayout(False)
        Me.panel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSubsidiaryPersons As System.Windows.Forms.Label
    Friend WithEvents txtSubsidiaryPersons As System.Windows.Forms.TextBox
    Friend WithEvents lblSubsidiaryDate As System.Windows.Forms.Label
    Friend WithEvents txtSubsidiaryDate As System.Windows.Forms.TextBox
    Friend WithEvents dataPicker As OBVEVO.Common.DatePicker
    Friend WithEvents lblSubsidiaryResult As System.Windows.Forms.Label
    Friend WithEvents txtSubsidiaryResult As System.Windows.Forms.TextBox
    Friend WithEvents panel As System.Windows.Forms.Panel
    Friend WithEvents panelWithButtons As System.Windows.Forms.Panel
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtSubsidiarySum As System.Windows.Forms.TextBox
    Friend WithEvents lblSubsidiarySum As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents linkSetDirectorName As System.Windows.Forms.LinkLabel
    Friend WithEvents lblWarningOldForm As System.Windows.Forms.Label
End Class
End Namespace
