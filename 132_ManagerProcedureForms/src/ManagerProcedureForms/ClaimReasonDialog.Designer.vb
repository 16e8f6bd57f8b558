Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClaimReasonDialog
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
        Me.bCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtClaimReason = New System.Windows.Forms.TextBox()
        Me.lblClaimReason = New System.Windows.Forms.Label()
        Me.btnSetDefaultClaimReason = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'bCancel
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCancel.Location = New System.Drawing.Point(376, 111)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(96, 24)
        Me.bCancel.TabIndex = 10
        Me.bCancel.Text = "Отмена"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(241, 111)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(129, 24)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "Начать импорт"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'txtClaimReason
        '
        Me.txtClaimReason.Location = New System.Drawing.Point(12, 30)
        Me.txtClaimReason.Name = "txtClaimReason"
        Me.txtClaimReason.Size = New System.Drawing.Size(457, 20)
        Me.txtClaimReason.TabIndex = 16
        '
        'lblClaimReason
        '
        Me.lblClaimReason.AutoSize = True
        Me.lblClaimReason.Location = New System.Drawing.Point(12, 9)
        Me.lblClaimReason.Name = "lblClaimReason"
        Me.lblClaimReason.Size = New System.Drawing.Size(233, 13)
        Me.lblClaimReason.TabIndex = 17
        Me.lblClaimReason.Text = "Основание включения требований в реестр:"
        '
        'btnSetDefaultClaimReason
        '
        Me.btnSetDefaultClaimReason.Location = New System.Drawing.Point(12, 56)
        Me.btnSetDefaultClaimReason.Name = "btnSetDefaultClaimReason"
        Me.btnSetDefaultClaimReason.Size = New System.Drawing.Size(358, 23)
        Me.btnSetDefaultClaimReason.TabIndex = 18
        Me.btnSetDefaultClaimReason.Text = "Вернуть формулировку основания включения по умолчанию"
        Me.btnSetDefaultClaimReason.UseVisualStyleBackColor = True
        Me.btnSetDefaultClaimReason.Visible = False
        '
        'FormBuildingImportFromClipboard
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bCancel
        Me.ClientSize = New System.Drawing.Size(484, 147)
        Me.Controls.Add(Me.btnSetDefaultClaimReason)
        Me.Controls.Add(Me.lblClaimReason)
        Me.Controls.Add(Me.txtClaimReason)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.bCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBuildingImportFromClipboard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт реестра жилых помещений из Excel через буфер обмена"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtClaimReason As System.Windows.Forms.TextBox
    Friend WithEvents lblClaimReason As System.Windows.Forms.Label
    Friend WithEvents btnSetDefaultClaimReason As System.Windows.Forms.Button
End Class
End Namespace
