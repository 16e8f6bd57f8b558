Namespace Lookup.ListLookup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCListLookup
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cbItemsList = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cbItemsList
        '
        Me.cbItemsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbItemsList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cbItemsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbItemsList.FormattingEnabled = True
        Me.cbItemsList.Location = New System.Drawing.Point(0, 0)
        Me.cbItemsList.Name = "cbItemsList"
        Me.cbItemsList.Size = New System.Drawing.Size(195, 21)
        Me.cbItemsList.TabIndex = 0
        '
        'UCListLookup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbItemsList)
        Me.Name = "UCListLookup"
        Me.Size = New System.Drawing.Size(195, 24)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cbItemsList As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
