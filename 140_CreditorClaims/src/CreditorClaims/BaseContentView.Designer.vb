Imports System.ComponentModel
Imports Xceed.SmartUI.Controls.ToolBar

Namespace CreditorClaims
Partial Class BaseContentView
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ContentViewToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents ContentRightToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Friend WithEvents lblProcedureAlert As System.Windows.Forms.Label
    Friend WithEvents PanelStatusBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelStatus As System.Windows.Forms.Panel
    Friend WithEvents PanelBorder As System.Windows.Forms.Panel
    Friend WithEvents pnlBodyBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlReviewBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Private WithEvents ContentViewStatusBar As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar
    Private WithEvents SpringPanel1 As SpacerPanel
    Private WithEvents pnlFileManager As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Private WithEvents pnlInstruction As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Private WithEvents pnlDate As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Private WithEvents pnlCalc As Xceed.SmartUI.Controls.ToolBar.Tool
    Private WithEvents pnlZakon As Xceed.SmartUI.Controls.ToolBar.Tool

    'Требуется конструктору форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContentViewToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.ContentRightToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.lblProcedureAlert = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PanelStatusBottom = New System.Windows.Forms.Panel()
        Me.PanelStatus = New System.Windows.Forms.Panel()
        Me.PanelBorder = New System.Windows.Forms.Panel()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlBodyBottom = New System.Windows.Forms.Panel()
        Me.pnlReviewBottom = New System.Windows.Forms.Panel()
        Me.ContentViewStatusBar = New Xceed.SmartUI.Controls.StatusBar.SmartStatusBar(Me.components)
        Me.SpringPanel1 = New SpacerPanel()
        Me.pnlFileManager = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.pnlInstruction = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.pnlDate = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        Me.pnlCalc = New Xceed.SmartUI.Controls.ToolBar.Tool()
        Me.pnlZakon = New Xceed.SmartUI.Controls.ToolBar.Tool()
        Me.Panel2.SuspendLayout()
        Me.PanelStatusBottom.SuspendLayout()
        Me.PanelBorder.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.ContentViewStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContentRightToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.White
        Me.pnlTop.Controls.Add(Me.ContentViewToolbar)
        Me.pnlTop.Controls.Add(Me.ContentRightToolbar)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.AutoSize = True
        Me.pnlTop.Size = New System.Drawing.Size(100, 50)
        Me.pnlTop.TabIndex = 0
        Me.pnlTop.Padding = New Padding(10,0,10,0)
        '
        'pnlBottom
        '
        Me.pnlBodyBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.pnlBodyBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBodyBottom.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlBodyBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlBodyBottom.Name = "pnlBottom"
        Me.pnlBodyBottom.Size = New System.Drawing.Size(544, 38)
        Me.pnlBodyBottom.TabIndex = 0
        Me.pnlBodyBottom.Padding = New Padding(21, 4, 0, 0)
        Me.pnlBodyBottom.Visible = False


        '
        'pnlReviewBottom
        '
        Me.pnlReviewBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.pnlReviewBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlReviewBottom.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlReviewBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlReviewBottom.Name = "pnlBottom"
        Me.pnlReviewBottom.Size = New System.Drawing.Size(544, 38)
        Me.pnlReviewBottom.TabIndex = 0
        Me.pnlReviewBottom.Padding = New Padding(21, 4, 0, 0)
        Me.pnlReviewBottom.Visible = False


        '
        'ContentViewToolbar
        '
        Me.ContentViewToolbar.BackColor = System.Drawing.Color.White
        Me.ContentViewToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ContentViewToolbar.Name = "ContentViewToolbar"
        Me.ContentViewToolbar.Size = New System.Drawing.Size(664, 30)
        Me.ContentViewToolbar.TabIndex = 0
        Me.ContentViewToolbar.Text = "ContentViewToolbar"
        '
        'ContentRightToolbar
        '
        Me.ContentRightToolbar.BackColor = System.Drawing.Color.White
        Me.ContentRightToolbar.Dock = System.Windows.Forms.DockStyle.Right
        Me.ContentRightToolbar.Location = New System.Drawing.Point(398, 0)
        Me.ContentRightToolbar.Name = "ContentRightToolbar"
        Me.ContentRightToolbar.Size = New System.Drawing.Size(250, 30)
        Me.ContentRightToolbar.TabIndex = 1
        Me.ContentRightToolbar.Text = "ContentRightToolbar"
        '
        'lblProcedureAlert
        '
        Me.lblProcedureAlert.BackColor = System.Drawing.SystemColors.Window
        Me.lblProcedureAlert.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblProcedureAlert.ForeColor = System.Drawing.Color.Red
        Me.lblProcedureAlert.Location = New System.Drawing.Point(88, 144)
        Me.lblProcedureAlert.Name = "lblProcedureAlert"
        Me.lblProcedureAlert.Size = New System.Drawing.Size(496, 160)
        Me.lblProcedureAlert.TabIndex = 5
        Me.lblProcedureAlert.Text = ""
        Me.lblProcedureAlert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 26)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(664, 406)
        Me.Panel2.TabIndex = 7
        Me.Panel2.Padding = New Padding(10, 0, 0, 0)
        '
        'PanelStatusBottom
        '
        Me.PanelStatusBottom.Controls.Add(Me.PanelStatus)
        Me.PanelStatusBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelStatusBottom.Location = New System.Drawing.Point(0, 409)
        Me.PanelStatusBottom.Name = "Panel1"
        Me.PanelStatusBottom.Size = New System.Drawing.Size(664, 51)
        Me.PanelStatusBottom.TabIndex = 8
        Me.PanelStatusBottom.Padding = New Padding(33, 0, 20, 0)

        '
        'PanelStatus
        '
        Me.PanelStatus.Controls.Add(Me.ContentViewStatusBar)
        Me.PanelStatus.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelStatus.Location = New System.Drawing.Point(0, 409)
        Me.PanelStatus.Name = "PanelStatus"
        Me.PanelStatus.Size = New System.Drawing.Size(664, 51)
        Me.PanelStatus.TabIndex = 8
        Me.PanelStatus.Padding = New Padding(0, 10, 0, 0)
        '
        'PanelBorder
        '
        Me.PanelBorder.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBorder.Location = New System.Drawing.Point(0, 409)
        Me.PanelBorder.Name = "PanelBorder"
        Me.PanelBorder.Size = New System.Drawing.Size(664, 1)
        Me.PanelBorder.TabIndex = 8
        Me.PanelBorder.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer))
        '
        'ContentViewStatusBar
        '
        Me.ContentViewStatusBar.BackColor = System.Drawing.Color.White
        Me.ContentViewStatusBar.Items.AddRange(New Object() {Me.pnlInstruction, Me.pnlFileManager, Me.pnlDate, Me.pnlCalc, Me.pnlZakon})
        Me.ContentViewStatusBar.Location = New System.Drawing.Point(0, 0)
        Me.ContentViewStatusBar.Name = "ContentViewStatusBar"
        Me.ContentViewStatusBar.TabIndex = 7
        Me.ContentViewStatusBar.Text = "ContentViewStatusBar"
        Me.ContentViewStatusBar.Dock = System.Windows.Forms.DockStyle.Fill

        '
        'pnlInstruction
        '
        Me.pnlInstruction.Text = "Инструкции по разделу"
        '
        'pnlInstruction
        '
        Me.pnlInstruction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.pnlInstruction.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(210, Byte))
        Me.pnlInstruction.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlInstruction.Visible = False
        '
        'pnlFileManager
        '
        Me.pnlFileManager.Text = "Файловое хранилище…"
        '
        'pnlFileManager
        '
        Me.pnlFileManager.ForeColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.pnlFileManager.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlFileManager.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'pnlDate
        '
        Me.pnlDate.Text = System.DateTime.Now.ToString("D")
        Me.pnlDate.Image = OBVEVO.UIBase.IconList.GetImage("calendar.png")
        Me.pnlDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.pnlDate.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlDate.ToolTipText = "Открыть календарь"
        Me.pnlDate.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'pnlCalc
        '
        Me.pnlCalc.Text = ""
        Me.pnlCalc.ToolTipText = "Открыть калькулятор"
        Me.pnlCalc.Image = OBVEVO.UIBase.IconList.GetImage("ico_calc.png")
        '
        'pnlZakon
        '
        Me.pnlZakon.Text = ""
        Me.pnlZakon.ToolTipText = "Открыть нормативную базу"
        Me.pnlZakon.Image = OBVEVO.UIBase.IconList.GetImage("zakon.png")


        '
        'BaseContentView
        '
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.pnlBodyBottom)
        Me.Controls.Add(Me.pnlReviewBottom)
        Me.Controls.Add(Me.PanelBorder)
        Me.Controls.Add(Me.PanelStatusBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.lblProcedureAlert)
        Me.Name = "BaseContentView"
        Me.Size = New System.Drawing.Size(664, 432)
        Me.PanelBorder.ResumeLayout(False)
        Me.PanelStatusBottom.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContentRightToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContentViewStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents Panel2 As System.Windows.Forms.Panel
End Class
End Namespace
