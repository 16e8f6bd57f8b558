Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCSection
    Inherits System.Windows.Forms.UserControl

    'UserControl отменяет метод Dispose для очистки списка компонентов.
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlHead = New System.Windows.Forms.Panel()
        Me.picImage = New System.Windows.Forms.PictureBox()
        Me.pnlHead.SuspendLayout()
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(31, 1)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Padding = New System.Windows.Forms.Padding(4, 0, 0, 3)
        Me.lblTitle.Size = New System.Drawing.Size(168, 39)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Название раздела"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlHead
        '
        Me.pnlHead.BackColor = System.Drawing.Color.Transparent
        Me.pnlHead.Controls.Add(Me.lblTitle)
        Me.pnlHead.Controls.Add(Me.picImage)
        Me.pnlHead.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHead.Location = New System.Drawing.Point(0, 0)
        Me.pnlHead.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlHead.Name = "pnlHead"
        Me.pnlHead.Padding = New System.Windows.Forms.Padding(5, 1, 1, 1)
        Me.pnlHead.Size = New System.Drawing.Size(200, 41)
        Me.pnlHead.TabIndex = 1
        '
        'picImage
        '
        Me.picImage.Dock = System.Windows.Forms.DockStyle.Left
        Me.picImage.Location = New System.Drawing.Point(5, 1)
        Me.picImage.Margin = New System.Windows.Forms.Padding(2)
        Me.picImage.Name = "picImage"
        Me.picImage.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.picImage.Size = New System.Drawing.Size(26, 39)
        Me.picImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picImage.TabIndex = 1
        Me.picImage.TabStop = False
        '
        'UCSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlHead)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "UCSection"
        Me.Size = New System.Drawing.Size(200, 41)
        Me.pnlHead.ResumeLayout(False)
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlHead As System.Windows.Forms.Panel
    Friend WithEvents picImage As System.Windows.Forms.PictureBox

End Class
End Namespace
