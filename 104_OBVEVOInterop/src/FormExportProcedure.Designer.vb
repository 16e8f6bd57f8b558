Namespace OBVEVO.Interop
Partial Class FormExportProcedure
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblSubStepDesc As System.Windows.Forms.Label
    Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents checkBoxRegistryCreditor As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxCurrentRequest As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxFinAnaliz As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxIncome As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxMassa As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxNote As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxAssembly As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxMail As System.Windows.Forms.CheckBox
    Friend WithEvents linkUnselectAll As System.Windows.Forms.LinkLabel
    Friend WithEvents linkSelectAll As System.Windows.Forms.LinkLabel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents pnlWithProgressbar As System.Windows.Forms.Panel
    Friend WithEvents lblInfoAboutFiles As System.Windows.Forms.Label
    Friend WithEvents pnlWithCheckBox As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormExportProcedure))
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblStepDesc = New System.Windows.Forms.Label()
        Me.lblSubStepDesc = New System.Windows.Forms.Label()
        Me.pbGrayTop = New System.Windows.Forms.PictureBox()
        Me.pbWhiteTop = New System.Windows.Forms.PictureBox()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox()
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pnlWithCheckBox = New System.Windows.Forms.Panel()
        Me.lblInfoAboutFiles = New System.Windows.Forms.Label()
        Me.checkBoxRegistryCreditor = New System.Windows.Forms.CheckBox()
        Me.checkBoxCurrentRequest = New System.Windows.Forms.CheckBox()
        Me.checkBoxFinAnaliz = New System.Windows.Forms.CheckBox()
        Me.checkBoxIncome = New System.Windows.Forms.CheckBox()
        Me.checkBoxMassa = New System.Windows.Forms.CheckBox()
        Me.checkBoxNote = New System.Windows.Forms.CheckBox()
        Me.checkBoxAssembly = New System.Windows.Forms.CheckBox()
        Me.checkBoxMail = New System.Windows.Forms.CheckBox()
        Me.linkUnselectAll = New System.Windows.Forms.LinkLabel()
        Me.linkSelectAll = New System.Windows.Forms.LinkLabel()
        Me.pnlWithProgressbar = New System.Windows.Forms.Panel()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.pnlTop.SuspendLayout()
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.pnlWithCheckBox.SuspendLayout()
        Me.pnlWithProgressbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTop.Controls.Add(Me.lblStepDesc)
        Me.pnlTop.Controls.Add(Me.lblSubStepDesc)
        Me.pnlTop.Controls.Add(Me.pbGrayTop)
        Me.pnlTop.Controls.Add(Me.pbWhiteTop)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(501, 42)
        Me.pnlTop.TabIndex = 4
        '
        'lblStepDesc
        '
        Me.lblStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStepDesc.Location = New System.Drawing.Point(23, 7)
        Me.lblStepDesc.Name = "lblStepDesc"
        Me.lblStepDesc.Size = New System.Drawing.Size(456, 16)
        Me.lblStepDesc.TabIndex = 5
        Me.lblStepDesc.Text = "Выберите данные по процедуре для экспорта"
        Me.lblStepDesc.UseMnemonic = False
        '
        'lblSubStepDesc
        '
        Me.lblSubStepDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSubStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSubStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSubStepDesc.Location = New System.Drawing.Point(56, 23)
        Me.lblSubStepDesc.Name = "lblSubStepDesc"
        Me.lblSubStepDesc.Size = New System.Drawing.Size(362, 0)
        Me.lblSubStepDesc.TabIndex = 1
        Me.lblSubStepDesc.UseMnemonic = False
        '
        'pbGrayTop
        '
        Me.pbGrayTop.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbGrayTop.Location = New System.Drawing.Point(0, 40)
        Me.pbGrayTop.Name = "pbGrayTop"
        Me.pbGrayTop.Size = New System.Drawing.Size(501, 1)
        Me.pbGrayTop.TabIndex = 3
        Me.pbGrayTop.TabStop = False
        '
        'pbWhiteTop
        '
        Me.pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbWhiteTop.Location = New System.Drawing.Point(0, 41)
        Me.pbWhiteTop.Name = "pbWhiteTop"
        Me.pbWhiteTop.Size = New System.Drawing.Size(501, 1)
        Me.pbWhiteTop.TabIndex = 2
        Me.pbWhiteTop.TabStop = False
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.Location = New System.Drawing.Point(245, 12)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(110, 29)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "&Далее >"
        '
        'pbWhiteBottom
        '
        Me.pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbWhiteBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbWhiteBottom.Location = New System.Drawing.Point(0, 1)
        Me.pbWhiteBottom.Name = "pbWhiteBottom"
        Me.pbWhiteBottom.Size = New System.Drawing.Size(501, 1)
        Me.pbWhiteBottom.TabIndex = 1
        Me.pbWhiteBottom.TabStop = False
        '
        'pbGrayBottom
        '
        Me.pbGrayBottom.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbGrayBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbGrayBottom.Location = New System.Drawing.Point(0, 0)
        Me.pbGrayBottom.Name = "pbGrayBottom"
        Me.pbGrayBottom.Size = New System.Drawing.Size(501, 1)
        Me.pbGrayBottom.TabIndex = 0
        Me.pbGrayBottom.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(373, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(110, 29)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Отмена"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnNext)
        Me.pnlBottom.Controls.Add(Me.pbWhiteBottom)
        Me.pnlBottom.Controls.Add(Me.pbGrayBottom)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 231)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(501, 58)
        Me.pnlBottom.TabIndex = 0
        '
        'pnlWithCheckBox
        '
        Me.pnlWithCheckBox.Controls.Add(Me.lblInfoAboutFiles)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxRegistryCreditor)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxCurrentRequest)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxFinAnaliz)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxIncome)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxMassa)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxNote)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxAssembly)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxMail)
        Me.pnlWithCheckBox.Controls.Add(Me.linkUnselectAll)
        Me.pnlWithCheckBox.Controls.Add(Me.linkSelectAll)
        Me.pnlWithCheckBox.Location = New System.Drawing.Point(0, 41)
        Me.pnlWithCheckBox.Name = "pnlWithCheckBox"
        Me.pnlWithCheckBox.Size = New System.Drawing.Size(499, 192)
        Me.pnlWithCheckBox.TabIndex = 17
        '
        'lblInfoAboutFiles
        '
        Me.lblInfoAboutFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfoAboutFiles.AutoSize = True
        Me.lblInfoAboutFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblInfoAboutFiles.Location = New System.Drawing.Point(28, 138)
        Me.lblInfoAboutFiles.Name = "lblInfoAboutFiles"
        Me.lblInfoAboutFiles.Size = New System.Drawing.Size(294, 13)
        Me.lblInfoAboutFiles.TabIndex = 18
        Me.lblInfoAboutFiles.Text = "Приложенные файлы не будут экспортированы."
        '
        'checkBoxRegistryCreditor
        '
        Me.checkBoxRegistryCreditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxRegistryCreditor.Checked = True
        Me.checkBoxRegistryCreditor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxRegistryCreditor.Location = New System.Drawing.Point(31, 14)
        Me.checkBoxRegistryCreditor.Name = "checkBoxRegistryCreditor"
        Me.checkBoxRegistryCreditor.Size = New System.Drawing.Size(177, 32)
        Me.checkBoxRegistryCreditor.TabIndex = 2
        Me.checkBoxRegistryCreditor.Text = "Реестр кредиторов"
        Me.checkBoxRegistryCreditor.UseVisualStyleBackColor = True
        '
        'checkBoxCurrentRequest
        '
        Me.checkBoxCurrentRequest.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxCurrentRequest.Checked = True
        Me.checkBoxCurrentRequest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxCurrentRequest.Location = New System.Drawing.Point(31, 44)
        Me.checkBoxCurrentRequest.Name = "checkBoxCurrentRequest"
        Me.checkBoxCurrentRequest.Size = New System.Drawing.Size(177, 32)
        Me.checkBoxCurrentRequest.TabIndex = 2
        Me.checkBoxCurrentRequest.Text = "Текущие требования"
        Me.checkBoxCurrentRequest.UseVisualStyleBackColor = True
        '
        'checkBoxFinAnaliz
        '
        Me.checkBoxFinAnaliz.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxFinAnaliz.Checked = True
        Me.checkBoxFinAnaliz.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxFinAnaliz.Location = New System.Drawing.Point(31, 104)
        Me.checkBoxFinAnaliz.Name = "checkBoxFinAnaliz"
        Me.checkBoxFinAnaliz.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.checkBoxFinAnaliz.Size = New System.Drawing.Size(168, 32)
        Me.checkBoxFinAnaliz.TabIndex = 2
        Me.checkBoxFinAnaliz.Text = "Финанализ"
        Me.checkBoxFinAnaliz.UseVisualStyleBackColor = True
        '
        'checkBoxIncome
        '
        Me.checkBoxIncome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxIncome.Checked = True
        Me.checkBoxIncome.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxIncome.Location = New System.Drawing.Point(239, 14)
        Me.checkBoxIncome.Name = "checkBoxIncome"
        Me.checkBoxIncome.Size = New System.Drawing.Size(225, 32)
        Me.checkBoxIncome.TabIndex = 2
        Me.checkBoxIncome.Text = "Доходы/Расходы"
        Me.checkBoxIncome.UseVisualStyleBackColor = True
        '
        'checkBoxMassa
        '
        Me.checkBoxMassa.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxMassa.Checked = True
        Me.checkBoxMassa.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxMassa.Location = New System.Drawing.Point(31, 74)
        Me.checkBoxMassa.Name = "checkBoxMassa"
        Me.checkBoxMassa.Size = New System.Drawing.Size(168, 32)
        Me.checkBoxMassa.TabIndex = 2
        Me.checkBoxMassa.Text = "Конкурсная масса"
        Me.checkBoxMassa.UseVisualStyleBackColor = True
        '
        'checkBoxNote
        '
        Me.checkBoxNote.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxNote.Checked = True
        Me.checkBoxNote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxNote.Location = New System.Drawing.Point(239, 74)
        Me.checkBoxNote.Name = "checkBoxNote"
        Me.checkBoxNote.Size = New System.Drawing.Size(250, 32)
        Me.checkBoxNote.TabIndex = 2
        Me.checkBoxNote.Text = "Примечания (во всех разделах)"
        Me.checkBoxNote.UseVisualStyleBackColor = True
        '
        'checkBoxAssembly
        '
        Me.checkBoxAssembly.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxAssembly.AutoCheck = False
        Me.checkBoxAssembly.Enabled = False
        Me.checkBoxAssembly.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.checkBoxAssembly.Location = New System.Drawing.Point(239, 104)
        Me.checkBoxAssembly.Name = "checkBoxAssembly"
        Me.checkBoxAssembly.Size = New System.Drawing.Size(179, 32)
        Me.checkBoxAssembly.TabIndex = 2
        Me.checkBoxAssembly.Text = "Собрания кредиторов"
        Me.checkBoxAssembly.UseVisualStyleBackColor = False
        '
        'checkBoxMail
        '
        Me.checkBoxMail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxMail.Checked = True
        Me.checkBoxMail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxMail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.checkBoxMail.Location = New System.Drawing.Point(239, 44)
        Me.checkBoxMail.Name = "checkBoxMail"
        Me.checkBoxMail.Size = New System.Drawing.Size(179, 32)
        Me.checkBoxMail.TabIndex = 2
        Me.checkBoxMail.Text = "Делопроизводство"
        Me.checkBoxMail.UseVisualStyleBackColor = True
        '
        'linkUnselectAll
        '
        Me.linkUnselectAll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkUnselectAll.Location = New System.Drawing.Point(152, 160)
        Me.linkUnselectAll.Name = "linkUnselectAll"
        Me.linkUnselectAll.Size = New System.Drawing.Size(75, 32)
        Me.linkUnselectAll.TabIndex = 2
        Me.linkUnselectAll.TabStop = True
        Me.linkUnselectAll.Text = "Снять всё"
        '
        'linkSelectAll
        '
        Me.linkSelectAll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkSelectAll.Location = New System.Drawing.Point(28, 160)
        Me.linkSelectAll.Name = "linkSelectAll"
        Me.linkSelectAll.Size = New System.Drawing.Size(118, 32)
        Me.linkSelectAll.TabIndex = 1
        Me.linkSelectAll.TabStop = True
        Me.linkSelectAll.Text = "Выбрать всё"
        '
        'pnlWithProgressbar
        '
        Me.pnlWithProgressbar.Controls.Add(Me.ProgressBar)
        Me.pnlWithProgressbar.Controls.Add(Me.lblInfo)
        Me.pnlWithProgressbar.Location = New System.Drawing.Point(0, 41)
        Me.pnlWithProgressbar.Name = "pnlWithProgressbar"
        Me.pnlWithProgressbar.Size = New System.Drawing.Size(501, 193)
        Me.pnlWithProgressbar.TabIndex = 17
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(12, 109)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(471, 27)
        Me.ProgressBar.Step = 0
        Me.ProgressBar.TabIndex = 18
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.AutoSize = True
        Me.lblInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInfo.Location = New System.Drawing.Point(20, 82)
        Me.lblInfo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(172, 13)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Идет экспорт данных в файл...."
        '
        'FormExportProcedure
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(501, 289)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlWithProgressbar)
        Me.Controls.Add(Me.pnlWithCheckBox)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExportProcedure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Экспорт процедуры"
        Me.pnlTop.ResumeLayout(False)
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlWithCheckBox.ResumeLayout(False)
        Me.pnlWithCheckBox.PerformLayout()
        Me.pnlWithProgressbar.ResumeLayout(False)
        Me.pnlWithProgressbar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
