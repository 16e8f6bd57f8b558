Namespace ManagerProcedureForms
Partial Class RestoreDataWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
    Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPage3 As System.Windows.Forms.Panel
    Friend WithEvents pnlPage1 As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPathZip As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OpenZipFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents LabelStep4 As System.Windows.Forms.Label
    Friend WithEvents LabelStep3 As System.Windows.Forms.Label
    Friend WithEvents LabelStep2 As System.Windows.Forms.Label
    Friend WithEvents LabelStep1 As System.Windows.Forms.Label
    Friend WithEvents lblPGRestoreStep As System.Windows.Forms.Label
    Friend WithEvents lnkRestoreProps As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRecomendation As System.Windows.Forms.Label
    Friend WithEvents pbPGRestoreStep As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RestoreDataWizard))
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.lblStepSubDesc = New System.Windows.Forms.Label
        Me.lblStepDesc = New System.Windows.Forms.Label
        Me.pbGrayTop = New System.Windows.Forms.PictureBox
        Me.pbWhiteTop = New System.Windows.Forms.PictureBox
        Me.pnlPage3 = New System.Windows.Forms.Panel
        Me.lblPGRestoreStep = New System.Windows.Forms.Label
        Me.pbPGRestoreStep = New System.Windows.Forms.PictureBox
        Me.LabelInfo = New System.Windows.Forms.Label
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.LabelStep4 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.LabelStep3 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.LabelStep2 = New System.Windows.Forms.Label
        Me.LabelStep1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.pnlPage1 = New System.Windows.Forms.Panel
        Me.lblRecomendation = New System.Windows.Forms.Label
        Me.lnkRestoreProps = New System.Windows.Forms.LinkLabel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxPathZip = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.OpenZipFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlTop.SuspendLayout()
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPage3.SuspendLayout()
        CType(Me.pbPGRestoreStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPage1.SuspendLayout()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTop.Controls.Add(Me.lblStepSubDesc)
        Me.pnlTop.Controls.Add(Me.lblStepDesc)
        Me.pnlTop.Controls.Add(Me.pbGrayTop)
        Me.pnlTop.Controls.Add(Me.pbWhiteTop)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(604, 60)
        Me.pnlTop.TabIndex = 4
        '
        'lblStepSubDesc
        '
        Me.lblStepSubDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepSubDesc.Location = New System.Drawing.Point(58, 28)
        Me.lblStepSubDesc.Name = "lblStepSubDesc"
        Me.lblStepSubDesc.Size = New System.Drawing.Size(518, 28)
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
        Me.pbGrayTop.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayTop.TabIndex = 3
        Me.pbGrayTop.TabStop = False
        '
        'pbWhiteTop
        '
        Me.pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbWhiteTop.Location = New System.Drawing.Point(0, 59)
        Me.pbWhiteTop.Name = "pbWhiteTop"
        Me.pbWhiteTop.Size = New System.Drawing.Size(604, 1)
        Me.pbWhiteTop.TabIndex = 2
        Me.pbWhiteTop.TabStop = False
        '
        'pnlPage3
        '
        Me.pnlPage3.Controls.Add(Me.lblPGRestoreStep)
        Me.pnlPage3.Controls.Add(Me.pbPGRestoreStep)
        Me.pnlPage3.Controls.Add(Me.LabelInfo)
        Me.pnlPage3.Controls.Add(Me.PictureBox4)
        Me.pnlPage3.Controls.Add(Me.LabelStep4)
        Me.pnlPage3.Controls.Add(Me.PictureBox3)
        Me.pnlPage3.Controls.Add(Me.LabelStep3)
        Me.pnlPage3.Controls.Add(Me.PictureBox2)
        Me.pnlPage3.Controls.Add(Me.LabelStep2)
        Me.pnlPage3.Controls.Add(Me.LabelStep1)
        Me.pnlPage3.Controls.Add(Me.PictureBox1)
        Me.pnlPage3.Controls.Add(Me.Label1)
        Me.pnlPage3.Controls.Add(Me.ProgressBar)
        Me.pnlPage3.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage3.Name = "pnlPage3"
        Me.pnlPage3.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage3.TabIndex = 7
        '
        'lblPGRestoreStep
        '
        Me.lblPGRestoreStep.AutoSize = True
        Me.lblPGRestoreStep.BackColor = System.Drawing.Color.Transparent
        Me.lblPGRestoreStep.Location = New System.Drawing.Point(84, 132)
        Me.lblPGRestoreStep.Name = "lblPGRestoreStep"
        Me.lblPGRestoreStep.Size = New System.Drawing.Size(251, 13)
        Me.lblPGRestoreStep.TabIndex = 21
        Me.lblPGRestoreStep.Text = "Восстановление из резервной копии PostgreSQL"
        '
        'pbPGRestoreStep
        '
        Me.pbPGRestoreStep.BackColor = System.Drawing.Color.Transparent
        Me.pbPGRestoreStep.Location = New System.Drawing.Point(64, 132)
        Me.pbPGRestoreStep.Name = "pbPGRestoreStep"
        Me.pbPGRestoreStep.Size = New System.Drawing.Size(16, 16)
        Me.pbPGRestoreStep.TabIndex = 20
        Me.pbPGRestoreStep.TabStop = False
        '
        'LabelInfo
        '
        Me.LabelInfo.Location = New System.Drawing.Point(28, 176)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(528, 17)
        Me.LabelInfo.TabIndex = 19
        '
        'PictureBox4
        '
        Me.PictureBox4.Location = New System.Drawing.Point(64, 156)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox4.TabIndex = 18
        Me.PictureBox4.TabStop = False
        '
        'LabelStep4
        '
        Me.LabelStep4.AutoSize = True
        Me.LabelStep4.Location = New System.Drawing.Point(84, 156)
        Me.LabelStep4.Name = "LabelStep4"
        Me.LabelStep4.Size = New System.Drawing.Size(157, 13)
        Me.LabelStep4.TabIndex = 17
        Me.LabelStep4.Text = "Удаление временных файлов"
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(64, 108)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox3.TabIndex = 16
        Me.PictureBox3.TabStop = False
        '
        'LabelStep3
        '
        Me.LabelStep3.AutoSize = True
        Me.LabelStep3.Location = New System.Drawing.Point(84, 108)
        Me.LabelStep3.Name = "LabelStep3"
        Me.LabelStep3.Size = New System.Drawing.Size(120, 13)
        Me.LabelStep3.TabIndex = 15
        Me.LabelStep3.Text = "Разархивация данных"
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(64, 84)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 14
        Me.PictureBox2.TabStop = False
        '
        'LabelStep2
        '
        Me.LabelStep2.AutoSize = True
        Me.LabelStep2.Location = New System.Drawing.Point(84, 84)
        Me.LabelStep2.Name = "LabelStep2"
        Me.LabelStep2.Size = New System.Drawing.Size(147, 13)
        Me.LabelStep2.TabIndex = 13
        Me.LabelStep2.Text = "Удаление текущих данных"
        '
        'LabelStep1
        '
        Me.LabelStep1.AutoSize = True
        Me.LabelStep1.Location = New System.Drawing.Point(84, 60)
        Me.LabelStep1.Name = "LabelStep1"
        Me.LabelStep1.Size = New System.Drawing.Size(165, 13)
        Me.LabelStep1.TabIndex = 12
        Me.LabelStep1.Text = "Подготовка к восстановлению"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(64, 60)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(28, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(348, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Подождите, пока закончатся все этапы восстановления:"
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(32, 200)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(556, 21)
        Me.ProgressBar.TabIndex = 3
        '
        'pnlPage1
        '
        Me.pnlPage1.Controls.Add(Me.lblRecomendation)
        Me.pnlPage1.Controls.Add(Me.lnkRestoreProps)
        Me.pnlPage1.Controls.Add(Me.Button1)
        Me.pnlPage1.Controls.Add(Me.Label4)
        Me.pnlPage1.Controls.Add(Me.TextBoxPathZip)
        Me.pnlPage1.Controls.Add(Me.Label5)
        Me.pnlPage1.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage1.Name = "pnlPage1"
        Me.pnlPage1.Size = New System.Drawing.Size(605, 253)
        Me.pnlPage1.TabIndex = 8
        Me.pnlPage1.Visible = False
        '
        'lblRecomendation
        '
        Me.lblRecomendation.AutoSize = True
        Me.lblRecomendation.ForeColor = System.Drawing.Color.Green
        Me.lblRecomendation.Location = New System.Drawing.Point(320, 92)
        Me.lblRecomendation.Margin = New System.Windows.Forms.Padding(0)
        Me.lblRecomendation.Name = "lblRecomendation"
        Me.lblRecomendation.Size = New System.Drawing.Size(93, 13)
        Me.lblRecomendation.TabIndex = 14
        Me.lblRecomendation.Text = "(рекомендуется)"
        '
        'lnkRestoreProps
        '
        Me.lnkRestoreProps.AutoSize = True
        Me.lnkRestoreProps.Location = New System.Drawing.Point(29, 92)
        Me.lnkRestoreProps.Margin = New System.Windows.Forms.Padding(0)
        Me.lnkRestoreProps.Name = "lnkRestoreProps"
        Me.lnkRestoreProps.Size = New System.Drawing.Size(291, 13)
        Me.lnkRestoreProps.TabIndex = 13
        Me.lnkRestoreProps.TabStop = True
        Me.lnkRestoreProps.Text = "Настройки восстановления данных из резервной копии"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(488, 176)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Выбрать"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(141, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Путь до резервной копии:"
        '
        'TextBoxPathZip
        '
        Me.TextBoxPathZip.Location = New System.Drawing.Point(32, 176)
        Me.TextBoxPathZip.Name = "TextBoxPathZip"
        Me.TextBoxPathZip.Size = New System.Drawing.Size(448, 21)
        Me.TextBoxPathZip.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(32, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(528, 32)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Мастер восстановления позволяет восстановить ранее сохраненые данные. Если вы исп" & _
            "ользуете сетевую копию базы данных, убедитесь, что все пользователи закрыли прог" & _
            "рамму."
        '
        'btnNext
        '
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Location = New System.Drawing.Point(394, 16)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(91, 23)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "&Далее >"
        '
        'btnBack
        '
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBack.Location = New System.Drawing.Point(302, 16)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(92, 23)
        Me.btnBack.TabIndex = 2
        Me.btnBack.Text = "< &Назад"
        '
        'pbWhiteBottom
        '
        Me.pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbWhiteBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbWhiteBottom.Location = New System.Drawing.Point(0, 1)
        Me.pbWhiteBottom.Name = "pbWhiteBottom"
        Me.pbWhiteBottom.Size = New System.Drawing.Size(604, 1)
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
        Me.pbGrayBottom.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayBottom.TabIndex = 0
        Me.pbGrayBottom.TabStop = False
        '
        'btnCancel
        '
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
        Me.pnlBottom.Controls.Add(Me.btnBack)
        Me.pnlBottom.Controls.Add(Me.pbWhiteBottom)
        Me.pnlBottom.Controls.Add(Me.pbGrayBottom)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 313)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(604, 48)
        Me.pnlBottom.TabIndex = 0
        '
        'OpenZipFileDialog
        '
        Me.OpenZipFileDialog.Filter = "Архивные файлы|*.zip;*.amb"
        Me.OpenZipFileDialog.RestoreDirectory = True
        Me.OpenZipFileDialog.Title = "Восстановление из резервной копии"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        '
        'FormRestoreDataWizard
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(604, 361)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlPage1)
        Me.Controls.Add(Me.pnlPage3)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRestoreDataWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Восстановление из резервной копии"
        Me.pnlTop.ResumeLayout(False)
        CType(Me.pbGrayTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWhiteTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPage3.ResumeLayout(False)
        Me.pnlPage3.PerformLayout()
        CType(Me.pbPGRestoreStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPage1.ResumeLayout(False)
        Me.pnlPage1.PerformLayout()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
