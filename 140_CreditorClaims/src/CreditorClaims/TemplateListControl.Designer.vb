Namespace CreditorClaims
Partial Class TemplateListControl
    Inherits System.Windows.Forms.UserControl

    'TemplateListControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TemplateListToolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents gridDocuments As OBVEVO.UIBase.BaseXceedListControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TemplateListToolBar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.gridDocuments = New OBVEVO.UIBase.BaseXceedListControl
        CType(Me.TemplateListToolBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TemplateListToolBar
        '
        Me.TemplateListToolBar.BackColor = System.Drawing.SystemColors.Control
        Me.TemplateListToolBar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TemplateListToolBar.Location = New System.Drawing.Point(0, 0)
        Me.TemplateListToolBar.Name = "TemplateListToolBar"
        Me.TemplateListToolBar.Size = New System.Drawing.Size(616, 26)
        Me.TemplateListToolBar.TabIndex = 0
        Me.TemplateListToolBar.TabStop = True
        Me.TemplateListToolBar.Text = "TemplateListToolBar"
        '
        'gridDocuments
        '
        Me.gridDocuments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDocuments.Location = New System.Drawing.Point(0, 26)
        Me.gridDocuments.Name = "gridDocuments"
        Me.gridDocuments.Size = New System.Drawing.Size(616, 398)
        Me.gridDocuments.TabIndex = 5
        '
        'TemplateListControl
        '
        Me.Controls.Add(Me.gridDocuments)
        Me.Controls.Add(Me.TemplateListToolBar)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Name = "TemplateList"
        Me.Size = New System.Drawing.Size(616, 424)
        CType(Me.TemplateListToolBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
