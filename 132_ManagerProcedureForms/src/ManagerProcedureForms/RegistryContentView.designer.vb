Namespace ManagerProcedureForms
Partial Public MustInherit Class RegistryContentView
    Inherits GridSectionControl

    Friend WithEvents ltotal1 As System.Windows.Forms.Label
    Friend WithEvents ltotal2 As System.Windows.Forms.Label
    Friend WithEvents ltotal3 As System.Windows.Forms.Label
    Friend WithEvents ltotal4 As System.Windows.Forms.Label
    Friend WithEvents ltotal5 As System.Windows.Forms.Label
    Friend WithEvents ltotal6 As System.Windows.Forms.Label

    Private Sub InitializeComponent()
        Me.ltotal1 = New System.Windows.Forms.Label()
        Me.ltotal2 = New System.Windows.Forms.Label()
        Me.ltotal3 = New System.Windows.Forms.Label()
        Me.ltotal4 = New System.Windows.Forms.Label()
        Me.ltotal5 = New System.Windows.Forms.Label()
        Me.ltotal6 = New System.Windows.Forms.Label()
        Me.pnlBodyBottom.Visible = True
        '
        'ltotal1
        '
        Me.ltotal1.Name = "ltotal1"
        Me.ltotal1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal1.AutoSize = True
        Me.ltotal1.Font = New System.Drawing.Font("Segoe UI", 13.25!, System.Drawing.FontStyle.Bold)
        Me.ltotal1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ltotal1.Text = "Итого: "
        '
        'ltotal2
        '
        Me.ltotal2.Name = "ltotal1"
        Me.ltotal2.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal2.AutoSize = True
        Me.ltotal2.Font = New System.Drawing.Font("Segoe UI", 13.25!)
        Me.ltotal2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ltotal3
        '
        Me.ltotal3.Name = "ltotal1"
        Me.ltotal3.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal3.AutoSize = True
        Me.ltotal3.Font = New System.Drawing.Font("Segoe UI", 13.25!)
        Me.ltotal3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ltotal4
        '
        Me.ltotal4.Name = "ltotal1"
        Me.ltotal4.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal4.AutoSize = True
        Me.ltotal4.Font = New System.Drawing.Font("Segoe UI", 13.25!)
        Me.ltotal4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ltotal5
        '
        Me.ltotal5.Name = "ltotal5"
        Me.ltotal5.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal5.AutoSize = True
        Me.ltotal5.Font = New System.Drawing.Font("Segoe UI", 13.25!)
        Me.ltotal5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ltotal5.Text = "="
        '
        'ltotal6
        '
        Me.ltotal6.Name = "ltotal6"
        Me.ltotal6.Dock = System.Windows.Forms.DockStyle.Left
        Me.ltotal6.AutoSize = True
        Me.ltotal6.Font = New System.Drawing.Font("Segoe UI", 13.25!, System.Drawing.FontStyle.Bold)
        Me.ltotal6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'RegistryContentView
        '
        Me.Name = "BaseRegistryContentView"
    End Sub

End Class
End Namespace
