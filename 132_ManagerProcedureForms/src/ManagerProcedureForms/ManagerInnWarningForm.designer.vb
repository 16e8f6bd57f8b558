Namespace ManagerProcedureForms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ManagerInnWarningForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso (components IsNot Nothing) Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        ' Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ' NOTE: The following procedure is required by the Windows Form Designer
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManagerInnWarningForm))
            Me.linkToFormManager = New System.Windows.Forms.LinkLabel()
            Me.tblFormContent = New System.Windows.Forms.TableLayoutPanel()
            Me.pnlButtons = New System.Windows.Forms.Panel()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnToRegProcedure = New System.Windows.Forms.Button()
            Me.tblFormContent.SuspendLayout()
            Me.pnlButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'linkToFormManager
            '
            Me.linkToFormManager.AutoSize = True
            Me.linkToFormManager.BackColor = System.Drawing.SystemColors.Window
            Me.linkToFormManager.LinkArea = New System.Windows.Forms.LinkArea(126, 5)
            Me.linkToFormManager.Location = New System.Drawing.Point(10, 10)
            Me.linkToFormManager.Margin = New System.Windows.Forms.Padding(10)
            Me.linkToFormManager.Name = "linkToFormManager"
            Me.linkToFormManager.Size = New System.Drawing.Size(459, 84)
            Me.linkToFormManager.TabIndex = 0
            Me.linkToFormManager.TabStop = True
            Me.linkToFormManager.Text = resources.GetString("linkToFormManager.Text")
            Me.linkToFormManager.UseCompatibleTextRendering = True
            '
            'tblFormContent
            '
            Me.tblFormContent.ColumnCount = 1
            Me.tblFormContent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblFormContent.Controls.Add(Me.pnlButtons, 0, 1)
            Me.tblFormContent.Controls.Add(Me.linkToFormManager, 0, 0)
            Me.tblFormContent.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblFormContent.Location = New System.Drawing.Point(0, 0)
            Me.tblFormContent.Name = "tblFormContent"
            Me.tblFormContent.RowCount = 2
            Me.tblFormContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblFormContent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
            Me.tblFormContent.Size = New System.Drawing.Size(482, 144)
            Me.tblFormContent.TabIndex = 1
            '
            'pnlButtons
            '
            Me.pnlButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlButtons.BackColor = System.Drawing.SystemColors.Control
            Me.pnlButtons.Controls.Add(Me.btnCancel)
            Me.pnlButtons.Controls.Add(Me.btnToRegProcedure)
            Me.pnlButtons.Location = New System.Drawing.Point(0, 104)
            Me.pnlButtons.Margin = New System.Windows.Forms.Padding(0)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(482, 40)
            Me.pnlButtons.TabIndex = 2
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(398, 10)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "Отмена"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'btnToRegProcedure
            '
            Me.btnToRegProcedure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnToRegProcedure.Location = New System.Drawing.Point(171, 10)
            Me.btnToRegProcedure.Name = "btnToRegProcedure"
            Me.btnToRegProcedure.Size = New System.Drawing.Size(217, 23)
            Me.btnToRegProcedure.TabIndex = 0
            Me.btnToRegProcedure.Text = "Перейти к регистрации процедуры"
            Me.btnToRegProcedure.UseVisualStyleBackColor = True
            '
            'FormManagerInnWarning
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.BackColor = System.Drawing.Color.White
            Me.ClientSize = New System.Drawing.Size(482, 144)
            Me.Controls.Add(Me.tblFormContent)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormManagerInnWarning"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "LORDATEC Триал"
            Me.tblFormContent.ResumeLayout(False)
            Me.tblFormContent.PerformLayout()
            Me.pnlButtons.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents linkToFormManager As System.Windows.Forms.LinkLabel
        Friend WithEvents tblFormContent As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnToRegProcedure As System.Windows.Forms.Button
    End Class
End Namespace
