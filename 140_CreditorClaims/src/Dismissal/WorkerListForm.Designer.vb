Namespace Dismissal
Partial Class WorkerListForm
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents WorkerGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents pnlImportOk As System.Windows.Forms.Panel
    Friend WithEvents pbImportOk As System.Windows.Forms.PictureBox
    Friend WithEvents lblImportOk As System.Windows.Forms.Label
    Friend WithEvents pnlImportHasError As System.Windows.Forms.Panel
    Friend WithEvents pbImportHasError As System.Windows.Forms.PictureBox
    Friend WithEvents lblImportHasError As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpDismissalDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtDismissalDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents toolBarWorker As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents searchToolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents btnPastWorkerExcel As System.Windows.Forms.Button
    Friend WithEvents cmImportTypes As System.Windows.Forms.ContextMenu
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents pnlToolBars As System.Windows.Forms.Panel
    Friend WithEvents pnlToolBarLeft As System.Windows.Forms.Panel
    Friend WithEvents menuGenerateRequest As CreditorClaims.MenuButton
    Friend WithEvents btnRegClaim As System.Windows.Forms.Button
    Friend WithEvents pnlToolBarRight As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnPastWorkerExcel = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlImportOk = New System.Windows.Forms.Panel()
        Me.pbImportOk = New System.Windows.Forms.PictureBox()
        Me.lblImportOk = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlImportHasError = New System.Windows.Forms.Panel()
        Me.pbImportHasError = New System.Windows.Forms.PictureBox()
        Me.lblImportHasError = New System.Windows.Forms.Label()
        Me.toolBarWorker = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.WorkerGrid = New OBVEVO.UIBase.BaseXceedListControl()
        Me.pnlToolBars = New System.Windows.Forms.Panel()
        Me.pnlToolBarRight = New System.Windows.Forms.Panel()
        Me.searchToolBar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlToolBarLeft = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDismissalDate = New System.Windows.Forms.MaskedTextBox()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.dtpDismissalDate = New OBVEVO.Common.DatePicker()
        Me.cmImportTypes = New System.Windows.Forms.ContextMenu()
        Me.menuGenerateRequest = New CreditorClaims.MenuButton()
        Me.btnRegClaim = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.pnlImportOk.SuspendLayout()
        CType(Me.pbImportOk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImportHasError.SuspendLayout()
        CType(Me.pbImportHasError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.toolBarWorker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.pnlToolBars.SuspendLayout()
        Me.pnlToolBarRight.SuspendLayout()
        CType(Me.searchToolBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlToolBarLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnPastWorkerExcel)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.pnlImportOk)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Controls.Add(Me.pnlImportHasError)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 514)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(984, 40)
        Me.Panel1.TabIndex = 202
        '
        'btnPastWorkerExcel
        '
        Me.btnPastWorkerExcel.Location = New System.Drawing.Point(12, 9)
        Me.btnPastWorkerExcel.Name = "btnPastWorkerExcel"
        Me.btnPastWorkerExcel.Size = New System.Drawing.Size(292, 23)
        Me.btnPastWorkerExcel.TabIndex = 207
        Me.btnPastWorkerExcel.Text = "Вставить таблицу из буфера обмена (Excel, Word)"
        Me.btnPastWorkerExcel.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(876, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 206
        Me.btnCancel.Text = "Отмена"
        '
        'pnlImportOk
        '
        Me.pnlImportOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlImportOk.Controls.Add(Me.pbImportOk)
        Me.pnlImportOk.Controls.Add(Me.lblImportOk)
        Me.pnlImportOk.Location = New System.Drawing.Point(196, 6)
        Me.pnlImportOk.Name = "pnlImportOk"
        Me.pnlImportOk.Size = New System.Drawing.Size(194, 30)
        Me.pnlImportOk.TabIndex = 7
        '
        'pbImportOk
        '
        Me.pbImportOk.Location = New System.Drawing.Point(7, 3)
        Me.pbImportOk.Name = "pbImportOk"
        Me.pbImportOk.Size = New System.Drawing.Size(24, 24)
        Me.pbImportOk.TabIndex = 9
        Me.pbImportOk.TabStop = False
        '
        'lblImportOk
        '
        Me.lblImportOk.AutoSize = True
        Me.lblImportOk.Location = New System.Drawing.Point(33, 6)
        Me.lblImportOk.Margin = New System.Windows.Forms.Padding(0)
        Me.lblImportOk.Name = "lblImportOk"
        Me.lblImportOk.Size = New System.Drawing.Size(144, 13)
        Me.lblImportOk.TabIndex = 7
        Me.lblImportOk.Text = "- импортированно успешно"
        Me.lblImportOk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(774, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "ОК"
        '
        'pnlImportHasError
        '
        Me.pnlImportHasError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlImportHasError.Controls.Add(Me.pbImportHasError)
        Me.pnlImportHasError.Controls.Add(Me.lblImportHasError)
        Me.pnlImportHasError.Location = New System.Drawing.Point(396, 6)
        Me.pnlImportHasError.Name = "pnlImportHasError"
        Me.pnlImportHasError.Size = New System.Drawing.Size(182, 30)
        Me.pnlImportHasError.TabIndex = 206
        '
        'pbImportHasError
        '
        Me.pbImportHasError.ErrorImage = Nothing
        Me.pbImportHasError.InitialImage = Nothing
        Me.pbImportHasError.Location = New System.Drawing.Point(3, 3)
        Me.pbImportHasError.Name = "pbImportHasError"
        Me.pbImportHasError.Size = New System.Drawing.Size(24, 24)
        Me.pbImportHasError.TabIndex = 13
        Me.pbImportHasError.TabStop = False
        '
        'lblImportHasError
        '
        Me.lblImportHasError.AutoSize = True
        Me.lblImportHasError.Location = New System.Drawing.Point(30, 6)
        Me.lblImportHasError.Margin = New System.Windows.Forms.Padding(0)
        Me.lblImportHasError.Name = "lblImportHasError"
        Me.lblImportHasError.Size = New System.Drawing.Size(132, 13)
        Me.lblImportHasError.TabIndex = 12
        Me.lblImportHasError.Text = "- необходимо проверить"
        Me.lblImportHasError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'toolBarWorker
        '
        Me.toolBarWorker.BackColor = System.Drawing.SystemColors.Control
        Me.toolBarWorker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolBarWorker.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.toolBarWorker.Location = New System.Drawing.Point(0, 0)
        Me.toolBarWorker.Name = "toolBarWorker"
        Me.toolBarWorker.Size = New System.Drawing.Size(413, 40)
        Me.toolBarWorker.TabIndex = 203
        Me.toolBarWorker.TabStop = True
        Me.toolBarWorker.Text = "toolBarWorker"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.WorkerGrid)
        Me.pnlMain.Controls.Add(Me.pnlToolBars)
        Me.pnlMain.Controls.Add(Me.Panel1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMain.Location = New System.Drawing.Point(0, 26)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(984, 554)
        Me.pnlMain.TabIndex = 205
        '
        'WorkerGrid
        '
        Me.WorkerGrid.BackColor = System.Drawing.Color.White
        Me.WorkerGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkerGrid.Location = New System.Drawing.Point(0, 40)
        Me.WorkerGrid.Name = "WorkerGrid"
        Me.WorkerGrid.Size = New System.Drawing.Size(984, 474)
        Me.WorkerGrid.TabIndex = 205
        '
        'pnlToolBars
        '
        Me.pnlToolBars.Controls.Add(Me.pnlToolBarRight)
        Me.pnlToolBars.Controls.Add(Me.pnlToolBarLeft)
        Me.pnlToolBars.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolBars.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.pnlToolBars.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolBars.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.pnlToolBars.Name = "pnlToolBars"
        Me.pnlToolBars.Size = New System.Drawing.Size(984, 40)
        Me.pnlToolBars.TabIndex = 206
        '
        'pnlToolBarRight
        '
        Me.pnlToolBarRight.Controls.Add(Me.searchToolBar)
        Me.pnlToolBarRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlToolBarRight.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.pnlToolBarRight.Location = New System.Drawing.Point(413, 0)
        Me.pnlToolBarRight.Name = "pnlToolBarRight"
        Me.pnlToolBarRight.Size = New System.Drawing.Size(571, 40)
        Me.pnlToolBarRight.TabIndex = 0
        '
        'searchToolBar
        '
        Me.searchToolBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.searchToolBar.BackColor = System.Drawing.SystemColors.Control
        Me.searchToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.searchToolBar.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.searchToolBar.Location = New System.Drawing.Point(22, 8)
        Me.searchToolBar.Name = "searchToolBar"
        Me.searchToolBar.Size = New System.Drawing.Size(571, 23)
        Me.searchToolBar.TabIndex = 204
        Me.searchToolBar.TabStop = True
        Me.searchToolBar.Text = "searchToolBar"
        '
        'pnlToolBarLeft
        '
        Me.pnlToolBarLeft.Controls.Add(Me.toolBarWorker)
        Me.pnlToolBarLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlToolBarLeft.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.pnlToolBarLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolBarLeft.Name = "pnlToolBarLeft"
        Me.pnlToolBarLeft.Size = New System.Drawing.Size(413, 40)
        Me.pnlToolBarLeft.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(325, 13)
        Me.Label1.TabIndex = 207
        Me.Label1.Text = "Работники должника уведомлены о предстоящем увольнении"
        '
        'txtDismissalDate
        '
        Me.txtDismissalDate.Location = New System.Drawing.Point(336, 6)
        Me.txtDismissalDate.Mask = "00/00/0000"
        Me.txtDismissalDate.Name = "txtDismissalDate"
        Me.txtDismissalDate.Size = New System.Drawing.Size(76, 21)
        Me.txtDismissalDate.TabIndex = 208
        Me.txtDismissalDate.ValidatingType = GetType(Date)
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'dtpDismissalDate
        '
        Me.dtpDismissalDate.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.dtpDismissalDate.Location = New System.Drawing.Point(415, 8)
        Me.dtpDismissalDate.Name = "dtpDismissalDate"
        Me.dtpDismissalDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpDismissalDate.TabIndex = 209
        '
        'menuGenerateRequest
        '
        Me.menuGenerateRequest.BackColor = System.Drawing.Color.FromArgb(217, 69, 74)
        Me.menuGenerateRequest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuGenerateRequest.ForeColor = System.Drawing.SystemColors.Control
        Me.menuGenerateRequest.Location = New System.Drawing.Point(438, 4)
        Me.menuGenerateRequest.Name = "menuGenerateRequest"
        Me.menuGenerateRequest.Size = New System.Drawing.Size(184, 23)
        Me.menuGenerateRequest.TabIndex = 211
        Me.menuGenerateRequest.Text = "Сформировать документы"
        Me.menuGenerateRequest.UseVisualStyleBackColor = False
        '
        'btnRegClaim
        '
        Me.btnRegClaim.BackColor = System.Drawing.Color.FromArgb(217, 69, 74)
        Me.btnRegClaim.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRegClaim.ForeColor = System.Drawing.SystemColors.Control
        Me.btnRegClaim.Location = New System.Drawing.Point(775, 4)
        Me.btnRegClaim.Name = "btnRegClaim"
        Me.btnRegClaim.Size = New System.Drawing.Size(206, 23)
        Me.btnRegClaim.TabIndex = 212
        Me.btnRegClaim.Text = "Зарегистрировать требование"
        Me.btnRegClaim.UseVisualStyleBackColor = False
        '
        'WorkerListForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(984, 580)
        Me.Controls.Add(Me.btnRegClaim)
        Me.Controls.Add(Me.menuGenerateRequest)
        Me.Controls.Add(Me.dtpDismissalDate)
        Me.Controls.Add(Me.txtDismissalDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1000, 600)
        Me.Name = "FormWorker"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Список работников"
        Me.Panel1.ResumeLayout(False)
        Me.pnlImportOk.ResumeLayout(False)
        Me.pnlImportOk.PerformLayout()
        CType(Me.pbImportOk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImportHasError.ResumeLayout(False)
        Me.pnlImportHasError.PerformLayout()
        CType(Me.pbImportHasError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.toolBarWorker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlToolBars.ResumeLayout(False)
        Me.pnlToolBarRight.ResumeLayout(False)
        CType(Me.searchToolBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlToolBarLeft.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
