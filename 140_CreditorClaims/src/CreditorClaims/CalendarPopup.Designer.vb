Option Strict On
Namespace CreditorClaims
Partial Class CalendarPopup
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents ctlCalendar As System.Windows.Forms.MonthCalendar
    Friend WithEvents pnlCalendar As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlCalendar = New System.Windows.Forms.Panel()
        Me.ctlCalendar = New System.Windows.Forms.MonthCalendar()
        Me.pnlCalendar.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCalendar
        '
        Me.pnlCalendar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCalendar.Controls.Add(Me.ctlCalendar)
        Me.pnlCalendar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCalendar.Location = New System.Drawing.Point(0, 0)
        Me.pnlCalendar.Name = "pnlCalendar"
        Me.pnlCalendar.Size = New System.Drawing.Size(640, 440)
        Me.pnlCalendar.TabIndex = 1
        '
        'ctlCalendar
        '
        Me.ctlCalendar.CalendarDimensions = New System.Drawing.Size(4, 3)
        Me.ctlCalendar.Location = New System.Drawing.Point(0, 0)
        Me.ctlCalendar.MaxSelectionCount = 1
        Me.ctlCalendar.Name = "ctlCalendar"
        Me.ctlCalendar.TabIndex = 1
        '
        'CalendarPopup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(640, 440)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlCalendar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalendarForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Календарь"
        Me.pnlCalendar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
