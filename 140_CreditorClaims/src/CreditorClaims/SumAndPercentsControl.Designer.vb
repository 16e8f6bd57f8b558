Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SumAndPercentsControl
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
        Me.flContent = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblSum = New System.Windows.Forms.Label()
        Me.lblPercents = New System.Windows.Forms.Label()
        Me.flContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'flContent
        '
        Me.flContent.AutoSize = True
        Me.flContent.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flContent.Controls.Add(Me.lblSum)
        Me.flContent.Controls.Add(Me.lblPercents)
        Me.flContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flContent.Location = New System.Drawing.Point(0, 0)
        Me.flContent.Name = "flContent"
        Me.flContent.Size = New System.Drawing.Size(172, 21)
        Me.flContent.TabIndex = 0
        '
        'lblSum
        '
        Me.lblSum.AutoSize = True
        Me.lblSum.Location = New System.Drawing.Point(0, 0)
        Me.lblSum.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSum.Name = "lblSum"
        Me.lblSum.Size = New System.Drawing.Size(128, 21)
        Me.lblSum.TabIndex = 0
        Me.lblSum.Text = "Сумма: 0,00 руб."
        '
        'lblPercents
        '
        Me.lblPercents.AutoSize = True
        Me.lblPercents.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPercents.Location = New System.Drawing.Point(130, 0)
        Me.lblPercents.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.lblPercents.Name = "lblPercents"
        Me.lblPercents.Size = New System.Drawing.Size(42, 21)
        Me.lblPercents.TabIndex = 1
        Me.lblPercents.Text = "(0%)"
        '
        'UCSumAndPercents
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.flContent)
        Me.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCSumAndPercents"
        Me.Size = New System.Drawing.Size(172, 21)
        Me.flContent.ResumeLayout(False)
        Me.flContent.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents flContent As FlowLayoutPanel
    Friend WithEvents lblSum As Label
    Friend WithEvents lblPercents As Label
End Class
End Namespace
