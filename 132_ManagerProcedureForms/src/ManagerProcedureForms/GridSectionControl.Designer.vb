Imports OBVEVO.UIBase
Imports System.Windows.Forms.Integration

Namespace ManagerProcedureForms
    Partial Class GridSectionControl
        Inherits BaseContentView

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Friend WithEvents ContentViewGrid As BaseXceedListControl
        Friend WithEvents CollapseButton As StandardImageButton
        Friend WithEvents m_SearchPanel As New ElementHost()

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Use the Code Editor to change it.
        <DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.ContentViewGrid = New BaseXceedListControl()
            Me.CollapseButton = New StandardImageButton()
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
            Me.CollapseButton.BackBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
            Me.CollapseButton.Location = New System.Drawing.Point(6, 3)
            Me.CollapseButton.ShowImage = False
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
            'GridSectionControl
            '
            Me.Name = "BaseExtGridControl"
            Me.Controls.SetChildIndex(Me.Panel2, 0)
            Me.Panel2.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
