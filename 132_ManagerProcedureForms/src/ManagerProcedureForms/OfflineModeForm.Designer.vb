Namespace ManagerProcedureForms
Partial Class OfflineModeForm
	Inherits System.Windows.Forms.Form

	Private components As System.ComponentModel.IContainer

	Friend WithEvents pnlTop As System.Windows.Forms.Panel
	Friend WithEvents lblStepDesc As System.Windows.Forms.Label
	Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
	Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
	Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
	Friend WithEvents btnNext As System.Windows.Forms.Button
	Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
	Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents pnlBottom As System.Windows.Forms.Panel

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OfflineModeForm))
		Me.pnlTop = New System.Windows.Forms.Panel()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		Me.lblStepSubDesc = New System.Windows.Forms.Label()
		Me.lblStepDesc = New System.Windows.Forms.Label()
		Me.pbGrayTop = New System.Windows.Forms.PictureBox()
		Me.pbWhiteTop = New System.Windows.Forms.PictureBox()
		Me.btnNext = New System.Windows.Forms.Button()
		Me.pbWhiteBottom = New System.Windows.Forms.PictureBox()
		Me.pbGrayBottom = New System.Windows.Forms.PictureBox()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.pnlBottom = New System.Windows.Forms.Panel()
		Me.pnlTop.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlBottom.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlTop
		'
		Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
		Me.pnlTop.Controls.Add(Me.PictureBox1)
		Me.pnlTop.Controls.Add(Me.lblStepSubDesc)
		Me.pnlTop.Controls.Add(Me.lblStepDesc)
		Me.pnlTop.Controls.Add(Me.pbGrayTop)
		Me.pnlTop.Controls.Add(Me.pbWhiteTop)
		Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlTop.Location = New System.Drawing.Point(0, 0)
		Me.pnlTop.Name = "pnlTop"
		Me.pnlTop.Size = New System.Drawing.Size(594, 60)
		Me.pnlTop.TabIndex = 4
		'
		'PictureBox1
		'
		Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.InitialImage = Nothing
		Me.PictureBox1.Location = New System.Drawing.Point(522, 3)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(54, 54)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.PictureBox1.TabIndex = 7
		Me.PictureBox1.TabStop = False
		'
		'lblStepSubDesc
		'
		Me.lblStepSubDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblStepSubDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblStepSubDesc.Location = New System.Drawing.Point(58, 28)
		Me.lblStepSubDesc.Name = "lblStepSubDesc"
		Me.lblStepSubDesc.Size = New System.Drawing.Size(463, 28)
		Me.lblStepSubDesc.TabIndex = 6
		Me.lblStepSubDesc.Text = "[Описание шага]"
		Me.lblStepSubDesc.UseMnemonic = False
		'
		'lblStepDesc
		'
		Me.lblStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.lblStepDesc.Location = New System.Drawing.Point(29, 12)
		Me.lblStepDesc.Name = "lblStepDesc"
		Me.lblStepDesc.Size = New System.Drawing.Size(456, 16)
		Me.lblStepDesc.TabIndex = 5
		Me.lblStepDesc.Text = "[Описание шага]"
		Me.lblStepDesc.UseMnemonic = False
		'
		'pbGrayTop
		'
		Me.pbGrayTop.BackColor = System.Drawing.SystemColors.ControlDark
		Me.pbGrayTop.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pbGrayTop.Location = New System.Drawing.Point(0, 58)
		Me.pbGrayTop.Name = "pbGrayTop"
		Me.pbGrayTop.Size = New System.Drawing.Size(594, 1)
		Me.pbGrayTop.TabIndex = 3
		Me.pbGrayTop.TabStop = False
		'
		'pbWhiteTop
		'
		Me.pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pbWhiteTop.Location = New System.Drawing.Point(0, 59)
		Me.pbWhiteTop.Name = "pbWhiteTop"
		Me.pbWhiteTop.Size = New System.Drawing.Size(594, 1)
		Me.pbWhiteTop.TabIndex = 2
		Me.pbWhiteTop.TabStop = False
		'
		'btnNext
		'
		Me.btnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnNext.Location = New System.Drawing.Point(394, 16)
		Me.btnNext.Name = "btnNext"
		Me.btnNext.Size = New System.Drawing.Size(91, 23)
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
		Me.pbWhiteBottom.Size = New System.Drawing.Size(594, 1)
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
		Me.pbGrayBottom.Size = New System.Drawing.Size(594, 1)
		Me.pbGrayBottom.TabIndex = 0
		Me.pbGrayBottom.TabStop = False
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(499, 16)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(91, 23)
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
		Me.pnlBottom.Location = New System.Drawing.Point(0, 425)
		Me.pnlBottom.Name = "pnlBottom"
		Me.pnlBottom.Size = New System.Drawing.Size(594, 47)
		Me.pnlBottom.TabIndex = 0
		'
		'FormCreateReplica
		'
		Me.AcceptButton = Me.btnNext
		Me.CancelButton = Me.btnCancel
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.ClientSize = New System.Drawing.Size(594, 472)
		Me.Controls.Add(Me.pnlBottom)
		Me.Controls.Add(Me.pnlTop)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(510, 410)
		Me.Name = "FormCreateReplica"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Переход в режим автономной работы"
		Me.pnlTop.ResumeLayout(False)
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlBottom.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
