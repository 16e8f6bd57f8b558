Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LivingWageItemForm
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDescriptionTitle = New System.Windows.Forms.Label
        Me.txtAmount = New System.Windows.Forms.TextBox
        Me.lblAmountTitle = New System.Windows.Forms.Label
        Me.lblCurrencyTypeTitle = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblGroupTitle = New System.Windows.Forms.Label
        Me.lblGroupTitleLabel = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtDescription)
        Me.Panel1.Controls.Add(Me.lblDescriptionTitle)
        Me.Panel1.Controls.Add(Me.txtAmount)
        Me.Panel1.Controls.Add(Me.lblAmountTitle)
        Me.Panel1.Controls.Add(Me.lblCurrencyTypeTitle)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.lblGroupTitle)
        Me.Panel1.Controls.Add(Me.lblGroupTitleLabel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(399, 363)
        Me.Panel1.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(17, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(366, 44)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Будет создана запись в разделе ""Имущество гражданина"""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(112, 86)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(193, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Наличные денежные средства"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(17, 179)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(366, 125)
        Me.txtDescription.TabIndex = 15
        '
        'lblDescriptionTitle
        '
        Me.lblDescriptionTitle.AutoSize = True
        Me.lblDescriptionTitle.Location = New System.Drawing.Point(17, 163)
        Me.lblDescriptionTitle.Name = "lblDescriptionTitle"
        Me.lblDescriptionTitle.Size = New System.Drawing.Size(72, 13)
        Me.lblDescriptionTitle.TabIndex = 14
        Me.lblDescriptionTitle.Text = "Примечание:"
        '
        'txtAmount
        '
        Me.txtAmount.Location = New System.Drawing.Point(17, 128)
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.Size = New System.Drawing.Size(144, 21)
        Me.txtAmount.TabIndex = 12
        Me.txtAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAmountTitle
        '
        Me.lblAmountTitle.AutoSize = True
        Me.lblAmountTitle.Location = New System.Drawing.Point(17, 110)
        Me.lblAmountTitle.Name = "lblAmountTitle"
        Me.lblAmountTitle.Size = New System.Drawing.Size(222, 13)
        Me.lblAmountTitle.TabIndex = 11
        Me.lblAmountTitle.Text = "Сумма, исключаемая из конкурсной массы"
        '
        'lblCurrencyTypeTitle
        '
        Me.lblCurrencyTypeTitle.AutoSize = True
        Me.lblCurrencyTypeTitle.Location = New System.Drawing.Point(165, 131)
        Me.lblCurrencyTypeTitle.Name = "lblCurrencyTypeTitle"
        Me.lblCurrencyTypeTitle.Size = New System.Drawing.Size(29, 13)
        Me.lblCurrencyTypeTitle.TabIndex = 8
        Me.lblCurrencyTypeTitle.Text = "руб."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Вид имущества:"
        '
        'lblGroupTitle
        '
        Me.lblGroupTitle.AutoSize = True
        Me.lblGroupTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblGroupTitle.Location = New System.Drawing.Point(70, 62)
        Me.lblGroupTitle.Name = "lblGroupTitle"
        Me.lblGroupTitle.Size = New System.Drawing.Size(132, 13)
        Me.lblGroupTitle.TabIndex = 3
        Me.lblGroupTitle.Text = "Денежные средства"
        '
        'lblGroupTitleLabel
        '
        Me.lblGroupTitleLabel.AutoSize = True
        Me.lblGroupTitleLabel.Location = New System.Drawing.Point(17, 62)
        Me.lblGroupTitleLabel.Name = "lblGroupTitleLabel"
        Me.lblGroupTitleLabel.Size = New System.Drawing.Size(47, 13)
        Me.lblGroupTitleLabel.TabIndex = 2
        Me.lblGroupTitleLabel.Text = "Группа:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 317)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(399, 46)
        Me.Panel2.TabIndex = 14
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(291, 11)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(189, 11)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 13
        Me.btnOK.Text = "Сохранить"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'FormLivingWageCreateItemObject
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(399, 363)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLivingWageCreateItemObject"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Добавить денежные средства для исключения из КМ"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblGroupTitle As Label
    Friend WithEvents lblGroupTitleLabel As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents lblDescriptionTitle As Label
    Friend WithEvents txtAmount As TextBox
    Friend WithEvents lblAmountTitle As Label
    Friend WithEvents lblCurrencyTypeTitle As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
End Class
End Namespace
