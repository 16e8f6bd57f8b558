Namespace App.Balance
    Partial Public Class FinanalizForm
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FinanalizForm))
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.lnkBalanceAbout = New System.Windows.Forms.LinkLabel()
            Me.Panel3 = New System.Windows.Forms.Panel()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnOk = New System.Windows.Forms.Button()
            Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
            Me.comboPeriod = New System.Windows.Forms.ComboBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
            Me.ctlToolBar = New System.Windows.Forms.ToolBar()
            Me.tbbStatic1 = New System.Windows.Forms.ToolBarButton()
            Me.tbbPeriodPrev = New System.Windows.Forms.ToolBarButton()
            Me.tbbPeriod = New System.Windows.Forms.ToolBarButton()
            Me.tbbPeriodNext = New System.Windows.Forms.ToolBarButton()
            Me.tbbSeparator1 = New System.Windows.Forms.ToolBarButton()
            Me.tbbCopyData = New System.Windows.Forms.ToolBarButton()
            Me.tbbInterpolateData = New System.Windows.Forms.ToolBarButton()
            Me.tbbSeparator4 = New System.Windows.Forms.ToolBarButton()
            Me.tbbAutoCompute = New System.Windows.Forms.ToolBarButton()
            Me.Separator3 = New System.Windows.Forms.ToolBarButton()
            Me.tbbBalancePrint = New System.Windows.Forms.ToolBarButton()
            Me.tbbSeparator2 = New System.Windows.Forms.ToolBarButton()
            Me.tbbImportFrom1C = New System.Windows.Forms.ToolBarButton()
            Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
            Me.ctlGrid = New CreditorClaims.SingleClickDataGrid()
            Me.Panel1.SuspendLayout()
            Me.Panel3.SuspendLayout()
            CType(Me.ctlGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.lnkBalanceAbout)
            Me.Panel1.Controls.Add(Me.Panel3)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.Panel1.Location = New System.Drawing.Point(4, 605)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(774, 36)
            Me.Panel1.TabIndex = 2
            '
            'lnkBalanceAbout
            '
            Me.lnkBalanceAbout.AutoSize = True
            Me.lnkBalanceAbout.LinkColor = System.Drawing.Color.Blue
            Me.lnkBalanceAbout.Location = New System.Drawing.Point(56, 12)
            Me.lnkBalanceAbout.Name = "lnkBalanceAbout"
            Me.lnkBalanceAbout.Size = New System.Drawing.Size(316, 13)
            Me.lnkBalanceAbout.TabIndex = 104
            Me.lnkBalanceAbout.TabStop = True
            Me.lnkBalanceAbout.Text = "Таблица соответствия кодов строк бухгалтерского баланса"
            '
            'Panel3
            '
            Me.Panel3.Controls.Add(Me.btnCancel)
            Me.Panel3.Controls.Add(Me.btnOk)
            Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
            Me.Panel3.Location = New System.Drawing.Point(422, 0)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Size = New System.Drawing.Size(352, 36)
            Me.Panel3.TabIndex = 30
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(256, 8)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(96, 24)
            Me.btnCancel.TabIndex = 30
            Me.btnCancel.Text = "Отмена"
            '
            'btnOk
            '
            Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(152, 8)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(96, 24)
            Me.btnOk.TabIndex = 29
            Me.btnOk.Text = "ОК"
            '
            'tipValidation
            '
            Me.tipValidation.AutoPopDelay = 5000
            Me.tipValidation.InitialDelay = 500
            Me.tipValidation.ReshowDelay = 500
            '
            'comboPeriod
            '
            Me.comboPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.comboPeriod.Location = New System.Drawing.Point(200, 8)
            Me.comboPeriod.Name = "comboPeriod"
            Me.comboPeriod.Size = New System.Drawing.Size(160, 21)
            Me.comboPeriod.TabIndex = 2
            '
            'Label1
            '
            Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label1.Location = New System.Drawing.Point(8, 8)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(152, 20)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Период для заполнения:"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'OpenFileDialog
            '
            Me.OpenFileDialog.Filter = "Текстовые файлы|*.txt|Все файлы|*.*"
            Me.OpenFileDialog.RestoreDirectory = True
            '
            'ctlToolBar
            '
            Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
            Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbStatic1, Me.tbbPeriodPrev, Me.tbbPeriod, Me.tbbPeriodNext, Me.tbbSeparator1, Me.tbbCopyData, Me.tbbInterpolateData, Me.tbbSeparator4, Me.tbbAutoCompute, Me.Separator3, Me.tbbBalancePrint, Me.tbbSeparator2, Me.tbbImportFrom1C})
            Me.ctlToolBar.Divider = False
            Me.ctlToolBar.DropDownArrows = True
            Me.ctlToolBar.ImageList = Me.ilsToolbar
            Me.ctlToolBar.Location = New System.Drawing.Point(4, 4)
            Me.ctlToolBar.Name = "ctlToolBar"
            Me.ctlToolBar.ShowToolTips = True
            Me.ctlToolBar.Size = New System.Drawing.Size(774, 30)
            Me.ctlToolBar.TabIndex = 3
            Me.ctlToolBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
            Me.ctlToolBar.Wrappable = False
            '
            'tbbStatic1
            '
            Me.tbbStatic1.Enabled = False
            Me.tbbStatic1.Name = "tbbStatic1"
            Me.tbbStatic1.Text = "Период для заполнения:"
            '
            'tbbPeriodPrev
            '
            Me.tbbPeriodPrev.ImageIndex = 0
            Me.tbbPeriodPrev.Name = "tbbPeriodPrev"
            Me.tbbPeriodPrev.ToolTipText = "Предыдущий период"
            '
            'tbbPeriod
            '
            Me.tbbPeriod.Enabled = False
            Me.tbbPeriod.Name = "tbbPeriod"
            Me.tbbPeriod.Text = "00.00.2000 — 00.00.2000  "
            '
            'tbbPeriodNext
            '
            Me.tbbPeriodNext.ImageIndex = 1
            Me.tbbPeriodNext.Name = "tbbPeriodNext"
            Me.tbbPeriodNext.ToolTipText = "Следующий период"
            '
            'tbbSeparator1
            '
            Me.tbbSeparator1.Name = "tbbSeparator1"
            Me.tbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'tbbCopyData
            '
            Me.tbbCopyData.ImageIndex = 5
            Me.tbbCopyData.Name = "tbbCopyData"
            Me.tbbCopyData.ToolTipText = "Копирование данных в указанный период"
            '
            'tbbInterpolateData
            '
            Me.tbbInterpolateData.ImageIndex = 4
            Me.tbbInterpolateData.Name = "tbbInterpolateData"
            Me.tbbInterpolateData.ToolTipText = "Расчет средних значений данных по значениям предыдущего и последующего перио" &
        "дов"
            '
            'tbbSeparator4
            '
            Me.tbbSeparator4.Name = "tbbSeparator4"
            Me.tbbSeparator4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'tbbAutoCompute
            '
            Me.tbbAutoCompute.ImageIndex = 2
            Me.tbbAutoCompute.Name = "tbbAutoCompute"
            Me.tbbAutoCompute.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
            Me.tbbAutoCompute.ToolTipText = "Автоматически пересчитывать промежуточные итоги"
            '
            'Separator3
            '
            Me.Separator3.Name = "Separator3"
            Me.Separator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'tbbBalancePrint
            '
            Me.tbbBalancePrint.ImageIndex = 6
            Me.tbbBalancePrint.Name = "tbbBalancePrint"
            Me.tbbBalancePrint.ToolTipText = "Печать данных баланса"
            '
            'tbbSeparator2
            '
            Me.tbbSeparator2.Name = "tbbSeparator2"
            Me.tbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
            '
            'tbbImportFrom1C
            '
            Me.tbbImportFrom1C.ImageIndex = 3
            Me.tbbImportFrom1C.Name = "tbbImportFrom1C"
            Me.tbbImportFrom1C.Text = "Импорт из 1С…"
            Me.tbbImportFrom1C.ToolTipText = "Импорт данных из 1С"
            '
            'ilsToolbar
            '
            Me.ilsToolbar.ImageStream = CType(resources.GetObject("ilsToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ilsToolbar.TransparentColor = System.Drawing.Color.Transparent
            Me.ilsToolbar.Images.SetKeyName(0, "")
            Me.ilsToolbar.Images.SetKeyName(1, "")
            Me.ilsToolbar.Images.SetKeyName(2, "")
            Me.ilsToolbar.Images.SetKeyName(3, "")
            Me.ilsToolbar.Images.SetKeyName(4, "")
            Me.ilsToolbar.Images.SetKeyName(5, "")
            Me.ilsToolbar.Images.SetKeyName(6, "")
            '
            'ctlGrid
            '
            Me.ctlGrid.BackgroundColor = System.Drawing.SystemColors.Window
            Me.ctlGrid.CaptionBackColor = System.Drawing.SystemColors.Control
            Me.ctlGrid.CaptionVisible = False
            Me.ctlGrid.DataMember = ""
            Me.ctlGrid.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ctlGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.ctlGrid.Location = New System.Drawing.Point(4, 34)
            Me.ctlGrid.Name = "ctlGrid"
            Me.ctlGrid.RowHeadersVisible = False
            Me.ctlGrid.RowHeaderWidth = 0
            Me.ctlGrid.SelectionBackColor = System.Drawing.SystemColors.Control
            Me.ctlGrid.Size = New System.Drawing.Size(774, 571)
            Me.ctlGrid.TabIndex = 1
            '
            'FinanalizForm
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(782, 645)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.comboPeriod)
            Me.Controls.Add(Me.ctlGrid)
            Me.Controls.Add(Me.ctlToolBar)
            Me.Controls.Add(Me.Panel1)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimumSize = New System.Drawing.Size(740, 400)
            Me.Name = "FormFinanalizData"
            Me.Padding = New System.Windows.Forms.Padding(4)
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Заполнение баланса и отчета"
            Me.Panel1.ResumeLayout(False)
            Me.Panel1.PerformLayout()
            Me.Panel3.ResumeLayout(False)
            CType(Me.ctlGrid, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOk As System.Windows.Forms.Button
        Friend WithEvents comboPeriod As System.Windows.Forms.ComboBox
        Friend WithEvents ctlGrid As CreditorClaims.SingleClickDataGrid
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents tbbPeriodPrev As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbPeriod As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbPeriodNext As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbSeparator1 As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbAutoCompute As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbSeparator2 As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbImportFrom1C As System.Windows.Forms.ToolBarButton
        Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
        Friend WithEvents tbbStatic1 As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbCopyData As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbInterpolateData As System.Windows.Forms.ToolBarButton
        Friend WithEvents tbbSeparator4 As System.Windows.Forms.ToolBarButton
        Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
        Friend WithEvents Separator3 As System.Windows.Forms.ToolBarButton
        Friend WithEvents lnkBalanceAbout As System.Windows.Forms.LinkLabel
        Friend WithEvents tbbBalancePrint As System.Windows.Forms.ToolBarButton

#End Region

    End Class
End Namespace
