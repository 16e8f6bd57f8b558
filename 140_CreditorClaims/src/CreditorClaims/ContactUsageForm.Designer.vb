Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactUsageForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.CantDeleteLabel = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.AcceptBtn = New System.Windows.Forms.Button()
        Me.SaveAsBtn = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.layoutPanelTable = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CantDeleteLabel
        '
        Me.CantDeleteLabel.AutoSize = True
        Me.CantDeleteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CantDeleteLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.CantDeleteLabel.Location = New System.Drawing.Point(3, 0)
        Me.CantDeleteLabel.Name = "CantDeleteLabel"
        Me.CantDeleteLabel.Padding = New System.Windows.Forms.Padding(3, 5, 3, 3)
        Me.CantDeleteLabel.Size = New System.Drawing.Size(578, 35)
        Me.CantDeleteLabel.TabIndex = 3
        Me.CantDeleteLabel.Text = "Нельзя удалить контрагента(ов) в связи с тем, что:"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.AcceptBtn)
        Me.FlowLayoutPanel1.Controls.Add(Me.SaveAsBtn)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 556)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(584, 30)
        Me.FlowLayoutPanel1.TabIndex = 2
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'AcceptBtn
        '
        Me.AcceptBtn.AutoSize = True
        Me.AcceptBtn.Dock = System.Windows.Forms.DockStyle.Right
        Me.AcceptBtn.Location = New System.Drawing.Point(506, 3)
        Me.AcceptBtn.Name = "AcceptBtn"
        Me.AcceptBtn.Size = New System.Drawing.Size(75, 23)
        Me.AcceptBtn.TabIndex = 2
        Me.AcceptBtn.Text = "Закрыть"
        Me.AcceptBtn.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AcceptBtn.UseVisualStyleBackColor = True
        '
        'SaveAsBtn
        '
        Me.SaveAsBtn.AutoSize = True
        Me.SaveAsBtn.Dock = System.Windows.Forms.DockStyle.Right
        Me.SaveAsBtn.Location = New System.Drawing.Point(283, 3)
        Me.SaveAsBtn.Name = "SaveAsBtn"
        Me.SaveAsBtn.Size = New System.Drawing.Size(217, 23)
        Me.SaveAsBtn.TabIndex = 1
        Me.SaveAsBtn.Text = "Сохранить сведения об использовании"
        Me.SaveAsBtn.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CantDeleteLabel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(584, 586)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.layoutPanelTable)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 38)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(578, 515)
        Me.Panel1.TabIndex = 4
        '
        'layoutPanelTable
        '
        Me.layoutPanelTable.AutoSize = True
        Me.layoutPanelTable.ColumnCount = 1
        Me.layoutPanelTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.layoutPanelTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.layoutPanelTable.Location = New System.Drawing.Point(0, 0)
        Me.layoutPanelTable.Name = "layoutPanelTable"
        Me.layoutPanelTable.RowCount = 1
        Me.layoutPanelTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.layoutPanelTable.Size = New System.Drawing.Size(578, 0)
        Me.layoutPanelTable.TabIndex = 0
        '
        'ContactUsageForm
        '
        Me.ClientSize = New System.Drawing.Size(584, 586)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FormContactUsingInfo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CantDeleteLabel As Label
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents AcceptBtn As Button
    Friend WithEvents SaveAsBtn As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents layoutPanelTable As TableLayoutPanel
End Class
End Namespace
