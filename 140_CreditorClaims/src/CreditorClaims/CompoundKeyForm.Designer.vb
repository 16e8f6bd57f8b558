Namespace CreditorClaims
    Partial Class CompoundKeyForm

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

        Friend WithEvents btnCPToFile As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
        Friend WithEvents lbLicense As System.Windows.Forms.CheckedListBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.btnCPToFile = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
            Me.lbLicense = New System.Windows.Forms.CheckedListBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'btnCPToFile
            '
            Me.btnCPToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnCPToFile.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCPToFile.Location = New System.Drawing.Point(16, 252)
            Me.btnCPToFile.Name = "btnCPToFile"
            Me.btnCPToFile.Size = New System.Drawing.Size(160, 24)
            Me.btnCPToFile.TabIndex = 2
            Me.btnCPToFile.Text = "Сохранить в файл…"
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(372, 252)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(96, 24)
            Me.btnCancel.TabIndex = 4
            Me.btnCancel.Text = "Закрыть"
            '
            'SaveFileDialog
            '
            Me.SaveFileDialog.DefaultExt = "txt"
            Me.SaveFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
            Me.SaveFileDialog.RestoreDirectory = True
            Me.SaveFileDialog.Title = "Сохранить в файле"
            '
            'lbLicense
            '
            Me.lbLicense.CheckOnClick = True
            Me.lbLicense.Location = New System.Drawing.Point(16, 24)
            Me.lbLicense.Name = "lbLicense"
            Me.lbLicense.Size = New System.Drawing.Size(452, 212)
            Me.lbLicense.TabIndex = 1
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.Label1.Location = New System.Drawing.Point(16, 8)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(323, 13)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Включить в составной запрос на регистрацию управляющих:"
            '
            'FormCompoundKey
            '
            Me.AcceptButton = Me.btnCancel
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(482, 284)
            Me.Controls.Add(Me.lbLicense)
            Me.Controls.Add(Me.btnCPToFile)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.Label1)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormCompoundKey"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Составной запрос на регистрацию"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
