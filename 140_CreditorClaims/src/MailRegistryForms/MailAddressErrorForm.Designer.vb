Namespace MailRegistryForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailAddressErrorForm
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pictureCustom As System.Windows.Forms.PictureBox
    Friend WithEvents panelWithButtons As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailAddressErrorForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblAddressError = New System.Windows.Forms.LinkLabel()
        Me.pictureCustom = New System.Windows.Forms.PictureBox()
        Me.panelWithButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.pictureCustom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelWithButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.Controls.Add(Me.lblAddressError)
        Me.Panel1.Controls.Add(Me.pictureCustom)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(437, 183)
        Me.Panel1.TabIndex = 8
        '
        'lblAddressError
        '
        Me.lblAddressError.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAddressError.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblAddressError.LinkArea = New System.Windows.Forms.LinkArea(127, 32)
        Me.lblAddressError.Location = New System.Drawing.Point(59, 14)
        Me.lblAddressError.Name = "lblAddressError"
        Me.lblAddressError.Size = New System.Drawing.Size(366, 157)
        Me.lblAddressError.TabIndex = 6
        Me.lblAddressError.TabStop = True
        Me.lblAddressError.Text = resources.GetString("lblAddressError.Text")
        Me.lblAddressError.UseCompatibleTextRendering = True
        '
        'pictureCustom
        '
        Me.pictureCustom.Location = New System.Drawing.Point(12, 14)
        Me.pictureCustom.Name = "pictureCustom"
        Me.pictureCustom.Size = New System.Drawing.Size(40, 40)
        Me.pictureCustom.TabIndex = 5
        Me.pictureCustom.TabStop = False
        '
        'panelWithButtons
        '
        Me.panelWithButtons.BackColor = System.Drawing.SystemColors.Control
        Me.panelWithButtons.Controls.Add(Me.btnCancel)
        Me.panelWithButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelWithButtons.Location = New System.Drawing.Point(0, 183)
        Me.panelWithButtons.Name = "panelWithButtons"
        Me.panelWithButtons.Size = New System.Drawing.Size(437, 48)
        Me.panelWithButtons.TabIndex = 7
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(329, 13)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "ОК"
        '
        'MailAddressErrorForm
        '
        Me.ClientSize = New System.Drawing.Size(437, 231)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panelWithButtons)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailRegistryAddressError"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "[Название окна]"
        Me.Panel1.ResumeLayout(False)
        CType(Me.pictureCustom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelWithButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAddressError As LinkLabel
End Class
End Namespace
