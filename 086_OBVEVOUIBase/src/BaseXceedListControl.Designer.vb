Partial Class BaseXceedListControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents Grid As Xceed.Grid.GridControl
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow
    Friend WithEvents ColumnManagerRow1 As OBVEVO.UIBase.MyColumnManagerRow
    Friend WithEvents PanelLoading As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Grid = New Xceed.Grid.GridControl()
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow()
        Me.ColumnManagerRow1 = New OBVEVO.UIBase.MyColumnManagerRow()
        Me.PanelLoading = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLoading.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowCellNavigation = False
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Grid.DataRowTemplate = Me.dataRowTemplate1
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.FixedHeaderRows.Add(Me.ColumnManagerRow1)
        Me.Grid.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Grid.GridLineBackColor = System.Drawing.Color.Transparent
        Me.Grid.GridLineColor = System.Drawing.Color.Transparent
        Me.Grid.GridLineStyle = System.Drawing.Drawing2D.DashStyle.Solid
        Me.Grid.InactiveSelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.Grid.InactiveSelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.Grid.Location = New System.Drawing.Point(0, 0)
        Me.Grid.Name = "Grid"
        Me.Grid.RowSelectorPane.Visible = False
        Me.Grid.RowSelectorPane.Width = 17
        Me.Grid.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.Grid.SelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.Grid.ShowFocusRectangle = False
        Me.Grid.ShowTreeLines = True
        Me.Grid.Size = New System.Drawing.Size(448, 288)
        Me.Grid.SynchronizeDetailGrids = True
        Me.Grid.TabIndex = 0
        Me.Grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        Me.Grid.UIStyle = Xceed.UI.UIStyle.Office2010
        '
        'dataRowTemplate1
        '
        Me.dataRowTemplate1.Height = 33
        Me.dataRowTemplate1.ShowTreeLine = True
        Me.dataRowTemplate1.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
        Me.dataRowTemplate1.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
        '
        'ColumnManagerRow1
        '
        Me.ColumnManagerRow1.BackColor = System.Drawing.Color.White
        Me.ColumnManagerRow1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ColumnManagerRow1.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ColumnManagerRow1.Height = 22
        '
        'PanelLoading
        '
        Me.PanelLoading.BackColor = System.Drawing.Color.White
        Me.PanelLoading.Controls.Add(Me.Label1)
        Me.PanelLoading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLoading.Location = New System.Drawing.Point(0, 0)
        Me.PanelLoading.Name = "PanelLoading"
        Me.PanelLoading.Size = New System.Drawing.Size(448, 288)
        Me.PanelLoading.TabIndex = 1
        Me.PanelLoading.Visible = False
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(448, 288)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Подождите, идет загрузка..."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BaseXceedListControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.PanelLoading)
        Me.Name = "BaseXceedListControl"
        Me.Size = New System.Drawing.Size(448, 288)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataRowTemplate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnManagerRow1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLoading.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
