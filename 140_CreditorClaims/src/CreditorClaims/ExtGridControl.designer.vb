Namespace CreditorClaims
Partial Class ExtGridControl
    Inherits BaseContentView

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not (components Is Nothing)) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ContentViewGrid As Global.OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents CollapseButton As ImageActionButton
    Friend WithEvents m_SearchPanel As System.Windows.Forms.Integration.ElementHost
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContentViewGrid = New Global.OBVEVO.UIBase.BaseXceedListControl()
        Me.CollapseButton = New ImageActionButton()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CollapseButton)
        Me.Panel2.Controls.Add(Me.ContentViewGrid)
        Me.Panel2.Name = "Panel2"
        '
        'CollapseButton
        '
        Me.CollapseButton.ActionImage = Nothing
        Me.CollapseButton.ActionImageHover = Nothing
        Me.CollapseButton.BackgroundBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
        Me.CollapseButton.Location = New System.Drawing.Point(6, 3)
        Me.CollapseButton.ShowBackground = False
        Me.CollapseButton.Name = "CollapseButton"
        Me.CollapseButton.Size = New System.Drawing.Size(22, 14)
        AddHandler Me.CollapseButton.Click, AddressOf Me.OnCollapseButtonClick
        Me.CollapseButton.Visible = False
        Me.CollapseButton.TabIndex = 3
        '
        'ContentViewGrid
        '
        Me.ContentViewGrid.BackColor = System.Drawing.SystemColors.Control
        Me.ContentViewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentViewGrid.ForeColor = System.Drawing.SystemColors.Control
        Me.ContentViewGrid.Location = New System.Drawing.Point(0, 0)
        Me.ContentViewGrid.Name = "ContentViewGrid"
        Me.ContentViewGrid.Size = New System.Drawing.Size(664, 406)
        Me.ContentViewGrid.TabIndex = 4
        '
        'm_SearchPanel
        '
        Me.m_SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelStatusBottom.Controls.Add(Me.m_SearchPanel)
        Me.PanelStatusBottom.Controls.SetChildIndex(Me.m_SearchPanel, 0)
        '
        'BaseExtGridControl
        '
        Me.Name = "BaseExtGridControl"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
