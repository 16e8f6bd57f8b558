Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeleteBindingItem
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.linkDelete = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lblDocumentName
        '
        Me.lblDocumentName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDocumentName.AutoSize = True
        Me.lblDocumentName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDocumentName.Location = New System.Drawing.Point(5, 0)
        Me.lblDocumentName.Name = "lblDocumentName"
        Me.lblDocumentName.Size = New System.Drawing.Size(35, 16)
        Me.lblDocumentName.TabIndex = 0
        Me.lblDocumentName.Text = "label1"
        '
        'linkDelete
        '
        Me.linkDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.linkDelete.Location = New System.Drawing.Point(600, 0)
        Me.linkDelete.Name = "linkDelete"
        Me.linkDelete.Size = New System.Drawing.Size(150, 18)
        Me.linkDelete.TabIndex = 1
        Me.linkDelete.TabStop = True
        Me.linkDelete.Text = "Удалить привязку"
        Me.linkDelete.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'DeptorBindingItem
        '
        Me.Controls.Add(Me.linkDelete)
        Me.Controls.Add(Me.lblDocumentName)
        Me.Name = "DeptorBindingItem"
        Me.Size = New System.Drawing.Size(750, 18)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDocumentName As System.Windows.Forms.Label
    Friend WithEvents linkDelete As System.Windows.Forms.LinkLabel
End Class
End Namespace
