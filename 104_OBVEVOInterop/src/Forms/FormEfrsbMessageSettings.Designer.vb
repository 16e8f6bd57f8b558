Namespace OBVEVO.Interop.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEfrsbMessageSettings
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEfrsbMessageSettings))
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbDateNextCourtHearingHelp = New System.Windows.Forms.PictureBox()
        Me.pbHeaderHelp = New System.Windows.Forms.PictureBox()
        Me.cbDateNextCourtHearing = New System.Windows.Forms.CheckBox()
        Me.cbTelephoneAU = New System.Windows.Forms.CheckBox()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.cbEMailAU = New System.Windows.Forms.CheckBox()
        Me.cbMobilePhoneAU = New System.Windows.Forms.CheckBox()
        Me.cbFaxAU = New System.Windows.Forms.CheckBox()
        Me.tlpCheckBoxes = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblFooter = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.pbDateNextCourtHearingHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHeaderHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpHeader.SuspendLayout()
        Me.tlpCheckBoxes.SuspendLayout()
        Me.tlpInfo.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ttHelp
        '
        Me.ttHelp.AutomaticDelay = 0
        Me.ttHelp.AutoPopDelay = 10000
        Me.ttHelp.InitialDelay = 0
        Me.ttHelp.ReshowDelay = 0
        '
        'pbDateNextCourtHearingHelp
        '
        Me.pbDateNextCourtHearingHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbDateNextCourtHearingHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbDateNextCourtHearingHelp.Location = New System.Drawing.Point(247, 118)
        Me.pbDateNextCourtHearingHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.pbDateNextCourtHearingHelp.Name = "pbDateNextCourtHearingHelp"
        Me.pbDateNextCourtHearingHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbDateNextCourtHearingHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbDateNextCourtHearingHelp.TabIndex = 5
        Me.pbDateNextCourtHearingHelp.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbDateNextCourtHearingHelp, "Данный чекбокс влияет только на сообщения, в" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "которых дата следующего судебного заседания" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ранее не указывалась.")
        '
        'pbHeaderHelp
        '
        Me.pbHeaderHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbHeaderHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbHeaderHelp.Location = New System.Drawing.Point(153, 0)
        Me.pbHeaderHelp.Margin = New System.Windows.Forms.Padding(0)
        Me.pbHeaderHelp.Name = "pbHeaderHelp"
        Me.pbHeaderHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbHeaderHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbHeaderHelp.TabIndex = 1
        Me.pbHeaderHelp.TabStop = False
        Me.ttHelp.SetToolTip(Me.pbHeaderHelp, resources.GetString("pbHeaderHelp.ToolTip"))
        '
        'cbDateNextCourtHearing
        '
        Me.cbDateNextCourtHearing.AutoSize = True
        Me.cbDateNextCourtHearing.Location = New System.Drawing.Point(10, 118)
        Me.cbDateNextCourtHearing.Margin = New System.Windows.Forms.Padding(5)
        Me.cbDateNextCourtHearing.Name = "cbDateNextCourtHearing"
        Me.cbDateNextCourtHearing.Size = New System.Drawing.Size(232, 17)
        Me.cbDateNextCourtHearing.TabIndex = 7
        Me.cbDateNextCourtHearing.Text = "Дату следующего судебного заседания"
        Me.cbDateNextCourtHearing.UseVisualStyleBackColor = True
        '
        'cbTelephoneAU
        '
        Me.cbTelephoneAU.AutoSize = True
        Me.cbTelephoneAU.Location = New System.Drawing.Point(10, 10)
        Me.cbTelephoneAU.Margin = New System.Windows.Forms.Padding(5)
        Me.cbTelephoneAU.Name = "cbTelephoneAU"
        Me.cbTelephoneAU.Size = New System.Drawing.Size(87, 17)
        Me.cbTelephoneAU.TabIndex = 3
        Me.cbTelephoneAU.Text = "Телефон АУ"
        Me.cbTelephoneAU.UseVisualStyleBackColor = True
        '
        'tlpHeader
        '
        Me.tlpHeader.AutoSize = True
        Me.tlpHeader.ColumnCount = 3
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.Controls.Add(Me.lblHeader, 0, 0)
        Me.tlpHeader.Controls.Add(Me.pbHeaderHelp, 1, 0)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(10, 10)
        Me.tlpHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 1
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.Size = New System.Drawing.Size(405, 17)
        Me.tlpHeader.TabIndex = 0
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHeader.Location = New System.Drawing.Point(2, 2)
        Me.lblHeader.Margin = New System.Windows.Forms.Padding(2)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(149, 13)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Отображать в сообщениях:"
        '
        'cbEMailAU
        '
        Me.cbEMailAU.AutoSize = True
        Me.cbEMailAU.Location = New System.Drawing.Point(10, 91)
        Me.cbEMailAU.Margin = New System.Windows.Forms.Padding(5)
        Me.cbEMailAU.Name = "cbEMailAU"
        Me.cbEMailAU.Size = New System.Drawing.Size(93, 17)
        Me.cbEMailAU.TabIndex = 6
        Me.cbEMailAU.Text = "Эл. почту АУ"
        Me.cbEMailAU.UseVisualStyleBackColor = True
        '
        'cbMobilePhoneAU
        '
        Me.cbMobilePhoneAU.AutoSize = True
        Me.cbMobilePhoneAU.Location = New System.Drawing.Point(10, 64)
        Me.cbMobilePhoneAU.Margin = New System.Windows.Forms.Padding(5)
        Me.cbMobilePhoneAU.Name = "cbMobilePhoneAU"
        Me.cbMobilePhoneAU.Size = New System.Drawing.Size(148, 17)
        Me.cbMobilePhoneAU.TabIndex = 5
        Me.cbMobilePhoneAU.Text = "Мобильный телефон АУ"
        Me.cbMobilePhoneAU.UseVisualStyleBackColor = True
        '
        'cbFaxAU
        '
        Me.cbFaxAU.AutoSize = True
        Me.cbFaxAU.Location = New System.Drawing.Point(10, 37)
        Me.cbFaxAU.Margin = New System.Windows.Forms.Padding(5)
        Me.cbFaxAU.Name = "cbFaxAU"
        Me.cbFaxAU.Size = New System.Drawing.Size(68, 17)
        Me.cbFaxAU.TabIndex = 4
        Me.cbFaxAU.Text = "Факс АУ"
        Me.cbFaxAU.UseVisualStyleBackColor = True
        '
        'tlpCheckBoxes
        '
        Me.tlpCheckBoxes.AutoSize = True
        Me.tlpCheckBoxes.ColumnCount = 3
        Me.tlpCheckBoxes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCheckBoxes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCheckBoxes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCheckBoxes.Controls.Add(Me.cbEMailAU, 0, 3)
        Me.tlpCheckBoxes.Controls.Add(Me.cbMobilePhoneAU, 0, 2)
        Me.tlpCheckBoxes.Controls.Add(Me.cbFaxAU, 0, 1)
        Me.tlpCheckBoxes.Controls.Add(Me.cbTelephoneAU, 0, 0)
        Me.tlpCheckBoxes.Controls.Add(Me.cbDateNextCourtHearing, 0, 4)
        Me.tlpCheckBoxes.Controls.Add(Me.pbDateNextCourtHearingHelp, 1, 4)
        Me.tlpCheckBoxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCheckBoxes.Location = New System.Drawing.Point(10, 27)
        Me.tlpCheckBoxes.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpCheckBoxes.Name = "tlpCheckBoxes"
        Me.tlpCheckBoxes.Padding = New System.Windows.Forms.Padding(5)
        Me.tlpCheckBoxes.RowCount = 5
        Me.tlpCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCheckBoxes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCheckBoxes.Size = New System.Drawing.Size(405, 145)
        Me.tlpCheckBoxes.TabIndex = 7
        '
        'tlpInfo
        '
        Me.tlpInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tlpInfo.ColumnCount = 1
        Me.tlpInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpInfo.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpInfo.Controls.Add(Me.tlpCheckBoxes, 0, 1)
        Me.tlpInfo.Controls.Add(Me.lblFooter, 0, 2)
        Me.tlpInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpInfo.Location = New System.Drawing.Point(0, 0)
        Me.tlpInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpInfo.Name = "tlpInfo"
        Me.tlpInfo.Padding = New System.Windows.Forms.Padding(10)
        Me.tlpInfo.RowCount = 4
        Me.tlpInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpInfo.Size = New System.Drawing.Size(425, 217)
        Me.tlpInfo.TabIndex = 0
        '
        'lblFooter
        '
        Me.lblFooter.AutoSize = True
        Me.lblFooter.Location = New System.Drawing.Point(12, 174)
        Me.lblFooter.Margin = New System.Windows.Forms.Padding(2)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(369, 13)
        Me.lblFooter.TabIndex = 0
        Me.lblFooter.Text = "Настройки будут применяться ко всем сообщениям данной процедуры"
        '
        'btnSave
        '
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSave.Location = New System.Drawing.Point(260, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 21)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(341, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 21)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tlpButtons
        '
        Me.tlpButtons.BackColor = System.Drawing.SystemColors.Control
        Me.tlpButtons.ColumnCount = 3
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnSave, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpButtons.Location = New System.Drawing.Point(3, 220)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.Size = New System.Drawing.Size(419, 27)
        Me.tlpButtons.TabIndex = 0
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpInfo, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(425, 250)
        Me.tlpMain.TabIndex = 0
        '
        'FormEfrsbMessageSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(425, 250)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEfrsbMessageSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройки сообщений ЕФРСБ"
        CType(Me.pbDateNextCourtHearingHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHeaderHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        Me.tlpCheckBoxes.ResumeLayout(False)
        Me.tlpCheckBoxes.PerformLayout()
        Me.tlpInfo.ResumeLayout(False)
        Me.tlpInfo.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents ttHelp As System.Windows.Forms.ToolTip
    Private WithEvents pbDateNextCourtHearingHelp As System.Windows.Forms.PictureBox
    Private WithEvents pbHeaderHelp As System.Windows.Forms.PictureBox
    Private WithEvents cbDateNextCourtHearing As System.Windows.Forms.CheckBox
    Private WithEvents cbTelephoneAU As System.Windows.Forms.CheckBox
    Private WithEvents tlpHeader As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblHeader As System.Windows.Forms.Label
    Private WithEvents cbEMailAU As System.Windows.Forms.CheckBox
    Private WithEvents cbMobilePhoneAU As System.Windows.Forms.CheckBox
    Private WithEvents cbFaxAU As System.Windows.Forms.CheckBox
    Private WithEvents tlpCheckBoxes As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpInfo As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblFooter As System.Windows.Forms.Label
    Private WithEvents btnSave As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel

End Class

End Namespace
