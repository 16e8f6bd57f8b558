Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FinReportDocGenForm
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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tblReportDate = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportDate = New System.Windows.Forms.Label()
        Me.dpReportDate = New OBVEVO.Common.CS.UI.Controls.DatePickerWF()
        Me.mtbReportDate = New System.Windows.Forms.MaskedTextBox()
        Me.cbSaveToFM = New System.Windows.Forms.CheckBox()
        Me.cbAddToMailOut = New System.Windows.Forms.CheckBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnGenerate = New System.Windows.Forms.Button()
        Me.cbShowManagerSign = New System.Windows.Forms.CheckBox()
        Me.tblReportDate.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblReportDate
        '
        Me.tblReportDate.ColumnCount = 3
        Me.tblReportDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblReportDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblReportDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.tblReportDate.Controls.Add(Me.lblReportDate, 0, 0)
        Me.tblReportDate.Controls.Add(Me.dpReportDate, 2, 0)
        Me.tblReportDate.Controls.Add(Me.mtbReportDate, 1, 0)
        Me.tblReportDate.Location = New System.Drawing.Point(12, 12)
        Me.tblReportDate.Margin = New System.Windows.Forms.Padding(2)
        Me.tblReportDate.Name = "tblReportDate"
        Me.tblReportDate.RowCount = 1
        Me.tblReportDate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblReportDate.Size = New System.Drawing.Size(274, 30)
        Me.tblReportDate.TabIndex = 0
        '
        'lblReportDate
        '
        Me.lblReportDate.AutoSize = True
        Me.lblReportDate.Location = New System.Drawing.Point(0, 7)
        Me.lblReportDate.Margin = New System.Windows.Forms.Padding(0, 7, 0, 0)
        Me.lblReportDate.Name = "lblReportDate"
        Me.lblReportDate.Size = New System.Drawing.Size(162, 13)
        Me.lblReportDate.TabIndex = 0
        Me.lblReportDate.Text = "Сформировать отчет на дату:"
        '
        'dpReportDate
        '
        Me.dpReportDate.Location = New System.Drawing.Point(244, 6)
        Me.dpReportDate.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.dpReportDate.Name = "dpReportDate"
        Me.dpReportDate.Size = New System.Drawing.Size(21, 20)
        Me.dpReportDate.TabIndex = 2
        '
        'mtbReportDate
        '
        Me.mtbReportDate.Location = New System.Drawing.Point(168, 2)
        Me.mtbReportDate.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.mtbReportDate.Mask = "00/00/0000"
        Me.mtbReportDate.Name = "mtbReportDate"
        Me.mtbReportDate.Size = New System.Drawing.Size(70, 21)
        Me.mtbReportDate.TabIndex = 3
        '
        'cbSaveToFM
        '
        Me.cbSaveToFM.AutoSize = True
        Me.cbSaveToFM.Location = New System.Drawing.Point(12, 50)
        Me.cbSaveToFM.Margin = New System.Windows.Forms.Padding(2)
        Me.cbSaveToFM.Name = "cbSaveToFM"
        Me.cbSaveToFM.Size = New System.Drawing.Size(203, 17)
        Me.cbSaveToFM.TabIndex = 1
        Me.cbSaveToFM.Text = "Сохранить в файловом хранилище"
        Me.cbSaveToFM.UseVisualStyleBackColor = True
        '
        'cbAddToMailOut
        '
        Me.cbAddToMailOut.AutoSize = True
        Me.cbAddToMailOut.Location = New System.Drawing.Point(12, 78)
        Me.cbAddToMailOut.Margin = New System.Windows.Forms.Padding(2)
        Me.cbAddToMailOut.Name = "cbAddToMailOut"
        Me.cbAddToMailOut.Size = New System.Drawing.Size(184, 17)
        Me.cbAddToMailOut.TabIndex = 2
        Me.cbAddToMailOut.Text = "Добавить в делопроизводство"
        Me.cbAddToMailOut.UseVisualStyleBackColor = True
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Control
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnGenerate)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 131)
        Me.pnlButtons.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(308, 38)
        Me.pnlButtons.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(226, 6)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(74, 22)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnGenerate
        '
        Me.btnGenerate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGenerate.Location = New System.Drawing.Point(90, 6)
        Me.btnGenerate.Margin = New System.Windows.Forms.Padding(2)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(126, 22)
        Me.btnGenerate.TabIndex = 0
        Me.btnGenerate.Text = "Сформировать"
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'cbShowManagerSign
        '
        Me.cbShowManagerSign.AutoSize = True
        Me.cbShowManagerSign.Location = New System.Drawing.Point(12, 106)
        Me.cbShowManagerSign.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowManagerSign.Name = "cbShowManagerSign"
        Me.cbShowManagerSign.Size = New System.Drawing.Size(138, 17)
        Me.cbShowManagerSign.TabIndex = 4
        Me.cbShowManagerSign.Text = "Добавить подпись АУ"
        Me.cbShowManagerSign.UseVisualStyleBackColor = True
        '
        'FormManagerFinReportDocGen
        '
        Me.AcceptButton = Me.btnGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(308, 169)
        Me.Controls.Add(Me.cbShowManagerSign)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.cbAddToMailOut)
        Me.Controls.Add(Me.cbSaveToFM)
        Me.Controls.Add(Me.tblReportDate)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerFinReportDocGen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Формирование отчета об использовании ДС"
        Me.tblReportDate.ResumeLayout(False)
        Me.tblReportDate.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents tblReportDate As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblReportDate As System.Windows.Forms.Label
    Private WithEvents dpReportDate As OBVEVO.Common.CS.UI.Controls.DatePickerWF
    Private WithEvents mtbReportDate As System.Windows.Forms.MaskedTextBox
    Private WithEvents cbSaveToFM As System.Windows.Forms.CheckBox
    Private WithEvents cbAddToMailOut As System.Windows.Forms.CheckBox
    Private WithEvents pnlButtons As System.Windows.Forms.Panel
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnGenerate As System.Windows.Forms.Button
    Private WithEvents cbShowManagerSign As System.Windows.Forms.CheckBox
End Class
End Namespace
