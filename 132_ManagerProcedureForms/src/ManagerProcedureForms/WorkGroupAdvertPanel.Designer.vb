Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkGroupAdvertPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WorkGroupAdvertPanel))
        Me.lnkAdvert = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lnkAdvert
        '
        Me.lnkAdvert.AutoSize = True
        Me.lnkAdvert.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkAdvert.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkAdvert.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.lnkAdvert.Location = New System.Drawing.Point(0, 0)
        Me.lnkAdvert.Margin = New System.Windows.Forms.Padding(0)
        Me.lnkAdvert.Name = "lnkAdvert"
        Me.lnkAdvert.Size = New System.Drawing.Size(698, 252)
        Me.lnkAdvert.TabIndex = 0
        Me.lnkAdvert.Text = resources.GetString("lnkAdvert.Text")
        '
        'UCTabWorkGroupAdvert
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.lnkAdvert)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCTabWorkGroupAdvert"
        Me.Size = New System.Drawing.Size(698, 252)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkAdvert As System.Windows.Forms.LinkLabel

End Class
End Namespace
