Namespace ManagerProcedureForms
Partial Class NavigationToolWindow
    Inherits Xceed.DockingWindows.ToolWindow

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        If Not (mLayoutManager Is Nothing) Then
            mLayoutManager.Dispose()
        End If
    End Sub

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ContentStatusBar As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar
    Friend WithEvents labelExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Friend WithEvents labelDeExp As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Friend WithEvents SeparatorTool1 As Xceed.SmartUI.Controls.ToolBar.SeparatorTool
    Friend WithEvents label3 As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Friend WithEvents panel As SectionPanel
    Friend WithEvents PinButton As PinButton2
    Friend WithEvents panelStatus As System.Windows.Forms.Panel
    Friend WithEvents Manager As Xceed.DockingWindows.DockLayoutManager

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent(ByVal windowState As Xceed.DockingWindows.ToolWindowState, ByVal panelWidth As Integer)
        Me.components = New System.ComponentModel.Container()
        Me.ContentStatusBar = New Xceed.SmartUI.Controls.StatusBar.SmartStatusBar(Me.components)
        Me.labelExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.labelDeExp = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.SeparatorTool1 = New Xceed.SmartUI.Controls.ToolBar.SeparatorTool()
        Me.label3 = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.PinButton = New PinButton2()
        Me.panelStatus = New System.Windows.Forms.Panel()
        CType(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelExp
        '
        Me.labelExp.Text = "развернуть все"
        Me.labelExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labelExp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.labelExp.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'labelDeExp
        '
        Me.labelDeExp.Text = "свернуть все"
        Me.labelDeExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labelDeExp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.labelDeExp.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'label3
        '
        Me.label3.Text = ""
        Me.label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        '
        'PinButton
        '
        Me.PinButton.Name = "pic"
        Me.PinButton.Size = New System.Drawing.Size(19, 18)
        Me.PinButton.BackColor = System.Drawing.Color.Transparent
        '
        'ContentStatusBar
        '
        Me.ContentStatusBar.BackColor = System.Drawing.SystemColors.Control
        Me.ContentStatusBar.Items.AddRange(New Object() {Me.labelDeExp, Me.SeparatorTool1, Me.labelExp, Me.label3})
        Me.ContentStatusBar.Location = New System.Drawing.Point(0, 0)
        Me.ContentStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ContentStatusBar.Size = New System.Drawing.Size(664, 20)
        Me.ContentStatusBar.Name = "ContentStatusBar"
        Me.ContentStatusBar.TabIndex = 7
        '
        'panelStatus
        '
        Me.panelStatus.Controls.Add(Me.ContentStatusBar)
        Me.panelStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelStatus.Location = New System.Drawing.Point(0, 0)
        Me.panelStatus.Name = "PanelStatus"
        Me.panelStatus.Size = New System.Drawing.Size(664, 22)
        Me.panelStatus.TabIndex = 8
        '
        'NavigationToolWindow
        '
        Me.BorderColor = System.Drawing.SystemColors.Control
        Me.Text = "Панель разделов"
        Me.State = windowState
        Me.Visible = False
        CType(Me.ContentStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
