Namespace CreditorClaims
	Partial Class ActionTemplateForm
		Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		Friend WithEvents splitter As System.Windows.Forms.Splitter
		Friend WithEvents pnlRightBody As System.Windows.Forms.Panel
		Friend WithEvents pnlBody As System.Windows.Forms.Panel
		Friend WithEvents pnlRightBottom As System.Windows.Forms.Panel
		Friend WithEvents toolbarMain As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar
		Friend WithEvents mainProcedureName As SectionMarkTool
		Friend WithEvents SpringPanel As SpacerPanel
		Private components As System.ComponentModel.IContainer

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ActionTemplateForm))
			Me.splitter = New System.Windows.Forms.Splitter()
			Me.pnlRightBody = New System.Windows.Forms.Panel()
			Me.pnlBody = New System.Windows.Forms.Panel()
			Me.pnlRightBottom = New System.Windows.Forms.Panel()
			Me.toolbarMain = New Xceed.SmartUI.Controls.StatusBar.SmartStatusBar(Me.components)
			Me.SpringPanel = New SpacerPanel()
			Me.mainProcedureName = New SectionMarkTool()
			Me.pnlRightBody.SuspendLayout()
			Me.pnlBody.SuspendLayout()
			CType(Me.toolbarMain, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'splitter
			'
			Me.splitter.BackColor = System.Drawing.SystemColors.Control
			Me.splitter.Location = New System.Drawing.Point(162, 0)
			Me.splitter.MinExtra = 0
			Me.splitter.MinSize = 0
			Me.splitter.Name = "splitter"
			Me.splitter.Size = New System.Drawing.Size(3, 541)
			Me.splitter.TabIndex = 5
			Me.splitter.TabStop = False
			'
			'pnlRightBody
			'
			Me.pnlRightBody.Controls.Add(Me.pnlBody)
			Me.pnlRightBody.Dock = System.Windows.Forms.DockStyle.Fill
			Me.pnlRightBody.Location = New System.Drawing.Point(165, 0)
			Me.pnlRightBody.Name = "pnlRightBody"
			Me.pnlRightBody.Size = New System.Drawing.Size(727, 541)
			Me.pnlRightBody.TabIndex = 6
			'
			'pnlBody
			'
			Me.pnlBody.Controls.Add(Me.pnlRightBottom)
			Me.pnlBody.Controls.Add(Me.toolbarMain)
			Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
			Me.pnlBody.Location = New System.Drawing.Point(0, 0)
			Me.pnlBody.Name = "pnlBody"
			Me.pnlBody.Size = New System.Drawing.Size(727, 541)
			Me.pnlBody.TabIndex = 1
			'
			'pnlRightBottom
			'
			Me.pnlRightBottom.BackColor = System.Drawing.Color.White
			Me.pnlRightBottom.Dock = System.Windows.Forms.DockStyle.Fill
			Me.pnlRightBottom.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
			Me.pnlRightBottom.Location = New System.Drawing.Point(0, 24)
			Me.pnlRightBottom.Name = "pnlRightBottom"
			Me.pnlRightBottom.Size = New System.Drawing.Size(727, 517)
			Me.pnlRightBottom.TabIndex = 1
			'
			'toolbarMain
			'
			Me.toolbarMain.BackColor = System.Drawing.SystemColors.Control
			Me.toolbarMain.Dock = System.Windows.Forms.DockStyle.Top
			Me.toolbarMain.Items.AddRange(New Object() {Me.SpringPanel, Me.mainProcedureName})
			Me.toolbarMain.Location = New System.Drawing.Point(0, 0)
			Me.toolbarMain.Name = "toolbarMain"
			Me.toolbarMain.Size = New System.Drawing.Size(892, 24)
			Me.toolbarMain.TabIndex = 0
			'
			'mainProcedureName
			'
			Me.mainProcedureName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
			Me.mainProcedureName.Text = "Выберите шаблон процедуры"
			'
			'FormActionTemplate
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
			Me.ClientSize = New System.Drawing.Size(892, 541)
			Me.Controls.Add(Me.pnlRightBody)
			Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.MinimumSize = New System.Drawing.Size(600, 400)
			Me.Name = "FormActionTemplate"
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.Text = "Шаблоны мероприятий"
			Me.pnlRightBody.ResumeLayout(False)
			Me.pnlBody.ResumeLayout(False)
			CType(Me.toolbarMain, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub

#End Region

	End Class
End Namespace
