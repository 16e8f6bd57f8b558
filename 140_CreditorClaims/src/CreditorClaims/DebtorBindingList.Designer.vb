Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebtorBindingList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblNoBindings = New System.Windows.Forms.Label()
        Me.linkNewDeptor = New System.Windows.Forms.LinkLabel()
        Me.pnlItems = New System.Windows.Forms.Panel()
        Me.gbDeptors = New System.Windows.Forms.GroupBox()
        Me.linkCurrentDeptor = New System.Windows.Forms.LinkLabel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.gbDeptors.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNoBindings
        '
        Me.lblNoBindings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNoBindings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNoBindings.Location = New System.Drawing.Point(10, 18)
        Me.lblNoBindings.Name = "lblNoBindings"
        Me.lblNoBindings.Size = New System.Drawing.Size(476, 16)
        Me.lblNoBindings.TabIndex = 20
        Me.lblNoBindings.Text = "Объект не имеет привязок к предприятиям"
        Me.lblNoBindings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'linkNewDeptor
        '
        Me.linkNewDeptor.Dock = System.Windows.Forms.DockStyle.Left
        Me.linkNewDeptor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.linkNewDeptor.Location = New System.Drawing.Point(3, 110)
        Me.linkNewDeptor.Name = "linkNewDeptor"
        Me.linkNewDeptor.Size = New System.Drawing.Size(286, 18)
        Me.linkNewDeptor.TabIndex = 1
        Me.linkNewDeptor.TabStop = True
        Me.linkNewDeptor.Text = "Привязать к процедуре..."
        Me.linkNewDeptor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlItems
        '
        Me.pnlItems.AutoScroll = True
        Me.pnlItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlItems.Location = New System.Drawing.Point(3, 16)
        Me.pnlItems.Name = "pnlItems"
        Me.pnlItems.Size = New System.Drawing.Size(572, 85)
        Me.pnlItems.TabIndex = 0
        Me.pnlItems.TabStop = True
        '
        'gbDeptors
        '
        Me.tlpMain.SetColumnSpan(Me.gbDeptors, 2)
        Me.gbDeptors.Controls.Add(Me.lblNoBindings)
        Me.gbDeptors.Controls.Add(Me.pnlItems)
        Me.gbDeptors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDeptors.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbDeptors.Location = New System.Drawing.Point(3, 3)
        Me.gbDeptors.Name = "gbDeptors"
        Me.gbDeptors.Size = New System.Drawing.Size(578, 104)
        Me.gbDeptors.TabIndex = 3
        Me.gbDeptors.TabStop = False
        Me.gbDeptors.Text = "Привязки к процедурам"
        '
        'linkCurrentDeptor
        '
        Me.linkCurrentDeptor.Dock = System.Windows.Forms.DockStyle.Right
        Me.linkCurrentDeptor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.linkCurrentDeptor.Location = New System.Drawing.Point(349, 110)
        Me.linkCurrentDeptor.Name = "linkCurrentDeptor"
        Me.linkCurrentDeptor.Size = New System.Drawing.Size(232, 18)
        Me.linkCurrentDeptor.TabIndex = 4
        Me.linkCurrentDeptor.TabStop = True
        Me.linkCurrentDeptor.Text = "Привязать к текущей процедуре"
        Me.linkCurrentDeptor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpMain.Controls.Add(Me.linkCurrentDeptor, 1, 1)
        Me.tlpMain.Controls.Add(Me.gbDeptors, 0, 0)
        Me.tlpMain.Controls.Add(Me.linkNewDeptor, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(584, 128)
        Me.tlpMain.TabIndex = 5
        '
        'DeptorBindingList
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "DeptorBindingList"
        Me.Size = New System.Drawing.Size(584, 128)
        Me.gbDeptors.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlItems As System.Windows.Forms.Panel
    Friend WithEvents lblNoBindings As System.Windows.Forms.Label
    Friend WithEvents linkNewDeptor As System.Windows.Forms.LinkLabel
    Friend WithEvents linkCurrentDeptor As System.Windows.Forms.LinkLabel
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents gbDeptors As System.Windows.Forms.GroupBox
End Class
End Namespace
