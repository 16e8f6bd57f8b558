Namespace App.Summary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistryClaimsPanelBottom
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpTotalSum = New System.Windows.Forms.TableLayoutPanel()
        Me.ucConfirmedPaidSum = New SumView()
        Me.ucTotalSum = New SumView()
        Me.ucConfirmedUnpaidSum = New SumView()
        Me.tlpUnconfirmedSum = New System.Windows.Forms.TableLayoutPanel()
        Me.ucUnconfirmedUnpaidSum = New SumView()
        Me.ucUnconfirmedPaidSum = New SumView()
        Me.linkCopyAll = New System.Windows.Forms.LinkLabel()
        Me.tlpIconsText = New System.Windows.Forms.TableLayoutPanel()
        Me.lblRefusedText = New System.Windows.Forms.Label()
        Me.lblTransferredText = New System.Windows.Forms.Label()
        Me.lblExcludedText = New System.Windows.Forms.Label()
        Me.lblNotIncludedText = New System.Windows.Forms.Label()
        Me.pbJoint = New System.Windows.Forms.PictureBox()
        Me.pbArchival = New System.Windows.Forms.PictureBox()
        Me.pbNotIncluded = New System.Windows.Forms.PictureBox()
        Me.pbExcluded = New System.Windows.Forms.PictureBox()
        Me.pbTransferred = New System.Windows.Forms.PictureBox()
        Me.pbRefused = New System.Windows.Forms.PictureBox()
        Me.lblJointText = New System.Windows.Forms.Label()
        Me.lblArchivalText = New System.Windows.Forms.Label()
        Me.tlpMain.SuspendLayout()
        Me.tlpTotalSum.SuspendLayout()
        Me.tlpUnconfirmedSum.SuspendLayout()
        Me.tlpIconsText.SuspendLayout()
        CType(Me.pbJoint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbArchival, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNotIncluded, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbExcluded, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTransferred, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbRefused, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.tlpTotalSum, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpUnconfirmedSum, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpIconsText, 0, 2)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Size = New System.Drawing.Size(601, 48)
        Me.tlpMain.TabIndex = 0
        '
        'tlpTotalSum
        '
        Me.tlpTotalSum.AutoSize = True
        Me.tlpTotalSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpTotalSum.ColumnCount = 4
        Me.tlpTotalSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTotalSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTotalSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTotalSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTotalSum.Controls.Add(Me.ucConfirmedPaidSum, 0, 0)
        Me.tlpTotalSum.Controls.Add(Me.ucTotalSum, 0, 0)
        Me.tlpTotalSum.Controls.Add(Me.ucConfirmedUnpaidSum, 1, 0)
        Me.tlpTotalSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTotalSum.Location = New System.Drawing.Point(0, 0)
        Me.tlpTotalSum.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTotalSum.Name = "tlpTotalSum"
        Me.tlpTotalSum.RowCount = 1
        Me.tlpTotalSum.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTotalSum.Size = New System.Drawing.Size(601, 16)
        Me.tlpTotalSum.TabIndex = 0
        '
        'ucConfirmedPaidSum
        '
        Me.ucConfirmedPaidSum.AutoSize = True
        Me.ucConfirmedPaidSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucConfirmedPaidSum.BackColor = System.Drawing.Color.Transparent
        Me.ucConfirmedPaidSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucConfirmedPaidSum.Location = New System.Drawing.Point(160, 0)
        Me.ucConfirmedPaidSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucConfirmedPaidSum.Name = "ucConfirmedPaidSum"
        Me.ucConfirmedPaidSum.Size = New System.Drawing.Size(160, 16)
        Me.ucConfirmedPaidSum.TabIndex = 2
        '
        'ucTotalSum
        '
        Me.ucTotalSum.AutoSize = True
        Me.ucTotalSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucTotalSum.BackColor = System.Drawing.Color.Transparent
        Me.ucTotalSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucTotalSum.Location = New System.Drawing.Point(0, 0)
        Me.ucTotalSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucTotalSum.Name = "ucTotalSum"
        Me.ucTotalSum.Size = New System.Drawing.Size(160, 16)
        Me.ucTotalSum.TabIndex = 0
        '
        'ucConfirmedUnpaidSum
        '
        Me.ucConfirmedUnpaidSum.AutoSize = True
        Me.ucConfirmedUnpaidSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucConfirmedUnpaidSum.BackColor = System.Drawing.Color.Transparent
        Me.ucConfirmedUnpaidSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucConfirmedUnpaidSum.Location = New System.Drawing.Point(320, 0)
        Me.ucConfirmedUnpaidSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucConfirmedUnpaidSum.Name = "ucConfirmedUnpaidSum"
        Me.ucConfirmedUnpaidSum.Size = New System.Drawing.Size(160, 16)
        Me.ucConfirmedUnpaidSum.TabIndex = 1
        '
        'tlpUnconfirmedSum
        '
        Me.tlpUnconfirmedSum.AutoSize = True
        Me.tlpUnconfirmedSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpUnconfirmedSum.ColumnCount = 4
        Me.tlpUnconfirmedSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpUnconfirmedSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpUnconfirmedSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpUnconfirmedSum.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpUnconfirmedSum.Controls.Add(Me.ucUnconfirmedUnpaidSum, 0, 0)
        Me.tlpUnconfirmedSum.Controls.Add(Me.ucUnconfirmedPaidSum, 0, 0)
        Me.tlpUnconfirmedSum.Controls.Add(Me.linkCopyAll, 2, 0)
        Me.tlpUnconfirmedSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpUnconfirmedSum.Location = New System.Drawing.Point(0, 16)
        Me.tlpUnconfirmedSum.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpUnconfirmedSum.Name = "tlpUnconfirmedSum"
        Me.tlpUnconfirmedSum.RowCount = 1
        Me.tlpUnconfirmedSum.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpUnconfirmedSum.Size = New System.Drawing.Size(601, 16)
        Me.tlpUnconfirmedSum.TabIndex = 1
        '
        'ucUnconfirmedUnpaidSum
        '
        Me.ucUnconfirmedUnpaidSum.AutoSize = True
        Me.ucUnconfirmedUnpaidSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucUnconfirmedUnpaidSum.BackColor = System.Drawing.Color.Transparent
        Me.ucUnconfirmedUnpaidSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucUnconfirmedUnpaidSum.Location = New System.Drawing.Point(160, 0)
        Me.ucUnconfirmedUnpaidSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucUnconfirmedUnpaidSum.Name = "ucUnconfirmedUnpaidSum"
        Me.ucUnconfirmedUnpaidSum.Size = New System.Drawing.Size(160, 16)
        Me.ucUnconfirmedUnpaidSum.TabIndex = 2
        '
        'ucUnconfirmedPaidSum
        '
        Me.ucUnconfirmedPaidSum.AutoSize = True
        Me.ucUnconfirmedPaidSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucUnconfirmedPaidSum.BackColor = System.Drawing.Color.Transparent
        Me.ucUnconfirmedPaidSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucUnconfirmedPaidSum.Location = New System.Drawing.Point(0, 0)
        Me.ucUnconfirmedPaidSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucUnconfirmedPaidSum.Name = "ucUnconfirmedPaidSum"
        Me.ucUnconfirmedPaidSum.Size = New System.Drawing.Size(160, 16)
        Me.ucUnconfirmedPaidSum.TabIndex = 0
        '
        'linkCopyAll
        '
        Me.linkCopyAll.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        Me.linkCopyAll.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.linkCopyAll.AutoSize = True
        Me.linkCopyAll.LinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        Me.linkCopyAll.Location = New System.Drawing.Point(325, 1)
        Me.linkCopyAll.Margin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.linkCopyAll.Name = "linkCopyAll"
        Me.linkCopyAll.Size = New System.Drawing.Size(94, 13)
        Me.linkCopyAll.TabIndex = 3
        Me.linkCopyAll.TabStop = True
        Me.linkCopyAll.Text = "Скопировать всё"
        Me.linkCopyAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkCopyAll.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        '
        'tlpIconsText
        '
        Me.tlpIconsText.AutoSize = True
        Me.tlpIconsText.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpIconsText.ColumnCount = 13
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpIconsText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpIconsText.Controls.Add(Me.lblRefusedText, 11, 0)
        Me.tlpIconsText.Controls.Add(Me.lblTransferredText, 9, 0)
        Me.tlpIconsText.Controls.Add(Me.lblExcludedText, 7, 0)
        Me.tlpIconsText.Controls.Add(Me.lblNotIncludedText, 5, 0)
        Me.tlpIconsText.Controls.Add(Me.pbJoint, 0, 0)
        Me.tlpIconsText.Controls.Add(Me.pbArchival, 2, 0)
        Me.tlpIconsText.Controls.Add(Me.pbNotIncluded, 4, 0)
        Me.tlpIconsText.Controls.Add(Me.pbExcluded, 6, 0)
        Me.tlpIconsText.Controls.Add(Me.pbTransferred, 8, 0)
        Me.tlpIconsText.Controls.Add(Me.pbRefused, 10, 0)
        Me.tlpIconsText.Controls.Add(Me.lblJointText, 1, 0)
        Me.tlpIconsText.Controls.Add(Me.lblArchivalText, 3, 0)
        Me.tlpIconsText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpIconsText.Location = New System.Drawing.Point(0, 32)
        Me.tlpIconsText.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpIconsText.Name = "tlpIconsText"
        Me.tlpIconsText.RowCount = 1
        Me.tlpIconsText.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpIconsText.Size = New System.Drawing.Size(601, 16)
        Me.tlpIconsText.TabIndex = 2
        '
        'lblRefusedText
        '
        Me.lblRefusedText.AutoSize = True
        Me.lblRefusedText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRefusedText.Location = New System.Drawing.Point(524, 0)
        Me.lblRefusedText.Name = "lblRefusedText"
        Me.lblRefusedText.Size = New System.Drawing.Size(74, 16)
        Me.lblRefusedText.TabIndex = 11
        Me.lblRefusedText.Text = "– отказанное"
        Me.lblRefusedText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTransferredText
        '
        Me.lblTransferredText.AutoSize = True
        Me.lblTransferredText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTransferredText.Location = New System.Drawing.Point(415, 0)
        Me.lblTransferredText.Name = "lblTransferredText"
        Me.lblTransferredText.Size = New System.Drawing.Size(87, 16)
        Me.lblTransferredText.TabIndex = 10
        Me.lblTransferredText.Text = "– перенесенное"
        Me.lblTransferredText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblExcludedText
        '
        Me.lblExcludedText.AutoSize = True
        Me.lblExcludedText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExcludedText.Location = New System.Drawing.Point(311, 0)
        Me.lblExcludedText.Name = "lblExcludedText"
        Me.lblExcludedText.Size = New System.Drawing.Size(82, 16)
        Me.lblExcludedText.TabIndex = 9
        Me.lblExcludedText.Text = "– исключенное"
        Me.lblExcludedText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNotIncludedText
        '
        Me.lblNotIncludedText.AutoSize = True
        Me.lblNotIncludedText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotIncludedText.Location = New System.Drawing.Point(201, 0)
        Me.lblNotIncludedText.Name = "lblNotIncludedText"
        Me.lblNotIncludedText.Size = New System.Drawing.Size(88, 16)
        Me.lblNotIncludedText.TabIndex = 8
        Me.lblNotIncludedText.Text = "– невключенное"
        Me.lblNotIncludedText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbJoint
        '
        Me.pbJoint.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbJoint.Location = New System.Drawing.Point(0, 0)
        Me.pbJoint.Margin = New System.Windows.Forms.Padding(0)
        Me.pbJoint.Name = "pbJoint"
        Me.pbJoint.Size = New System.Drawing.Size(16, 16)
        Me.pbJoint.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbJoint.TabIndex = 0
        Me.pbJoint.TabStop = False
        '
        'pbArchival
        '
        Me.pbArchival.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbArchival.Location = New System.Drawing.Point(98, 0)
        Me.pbArchival.Margin = New System.Windows.Forms.Padding(0)
        Me.pbArchival.Name = "pbArchival"
        Me.pbArchival.Size = New System.Drawing.Size(16, 16)
        Me.pbArchival.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbArchival.TabIndex = 1
        Me.pbArchival.TabStop = False
        '
        'pbNotIncluded
        '
        Me.pbNotIncluded.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbNotIncluded.Location = New System.Drawing.Point(182, 0)
        Me.pbNotIncluded.Margin = New System.Windows.Forms.Padding(0)
        Me.pbNotIncluded.Name = "pbNotIncluded"
        Me.pbNotIncluded.Size = New System.Drawing.Size(16, 16)
        Me.pbNotIncluded.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbNotIncluded.TabIndex = 2
        Me.pbNotIncluded.TabStop = False
        '
        'pbExcluded
        '
        Me.pbExcluded.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbExcluded.Location = New System.Drawing.Point(292, 0)
        Me.pbExcluded.Margin = New System.Windows.Forms.Padding(0)
        Me.pbExcluded.Name = "pbExcluded"
        Me.pbExcluded.Size = New System.Drawing.Size(16, 16)
        Me.pbExcluded.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbExcluded.TabIndex = 3
        Me.pbExcluded.TabStop = False
        '
        'pbTransferred
        '
        Me.pbTransferred.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbTransferred.Location = New System.Drawing.Point(396, 0)
        Me.pbTransferred.Margin = New System.Windows.Forms.Padding(0)
        Me.pbTransferred.Name = "pbTransferred"
        Me.pbTransferred.Size = New System.Drawing.Size(16, 16)
        Me.pbTransferred.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbTransferred.TabIndex = 4
        Me.pbTransferred.TabStop = False
        '
        'pbRefused
        '
        Me.pbRefused.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbRefused.Location = New System.Drawing.Point(505, 0)
        Me.pbRefused.Margin = New System.Windows.Forms.Padding(0)
        Me.pbRefused.Name = "pbRefused"
        Me.pbRefused.Size = New System.Drawing.Size(16, 16)
        Me.pbRefused.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbRefused.TabIndex = 5
        Me.pbRefused.TabStop = False
        '
        'lblJointText
        '
        Me.lblJointText.AutoSize = True
        Me.lblJointText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblJointText.Location = New System.Drawing.Point(19, 0)
        Me.lblJointText.Name = "lblJointText"
        Me.lblJointText.Size = New System.Drawing.Size(76, 16)
        Me.lblJointText.TabIndex = 6
        Me.lblJointText.Text = "– совместное"
        Me.lblJointText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblArchivalText
        '
        Me.lblArchivalText.AutoSize = True
        Me.lblArchivalText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblArchivalText.Location = New System.Drawing.Point(117, 0)
        Me.lblArchivalText.Name = "lblArchivalText"
        Me.lblArchivalText.Size = New System.Drawing.Size(62, 16)
        Me.lblArchivalText.TabIndex = 7
        Me.lblArchivalText.Text = "– архивное"
        Me.lblArchivalText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UCRegistryClaimsPanelBottom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tlpMain)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCRegistryClaimsPanelBottom"
        Me.Size = New System.Drawing.Size(601, 48)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpTotalSum.ResumeLayout(False)
        Me.tlpTotalSum.PerformLayout()
        Me.tlpUnconfirmedSum.ResumeLayout(False)
        Me.tlpUnconfirmedSum.PerformLayout()
        Me.tlpIconsText.ResumeLayout(False)
        Me.tlpIconsText.PerformLayout()
        CType(Me.pbJoint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbArchival, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNotIncluded, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbExcluded, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTransferred, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbRefused, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpTotalSum As TableLayoutPanel
    Friend WithEvents ucTotalSum As SumView
    Friend WithEvents ucConfirmedPaidSum As SumView
    Friend WithEvents ucConfirmedUnpaidSum As SumView
    Friend WithEvents tlpUnconfirmedSum As TableLayoutPanel
    Friend WithEvents ucUnconfirmedUnpaidSum As SumView
    Friend WithEvents ucUnconfirmedPaidSum As SumView
    Friend WithEvents tlpIconsText As TableLayoutPanel
    Friend WithEvents lblRefusedText As Label
    Friend WithEvents lblTransferredText As Label
    Friend WithEvents lblExcludedText As Label
    Friend WithEvents lblNotIncludedText As Label
    Friend WithEvents pbJoint As PictureBox
    Friend WithEvents pbArchival As PictureBox
    Friend WithEvents pbNotIncluded As PictureBox
    Friend WithEvents pbExcluded As PictureBox
    Friend WithEvents pbTransferred As PictureBox
    Friend WithEvents pbRefused As PictureBox
    Friend WithEvents lblJointText As Label
    Friend WithEvents lblArchivalText As Label
    Friend WithEvents linkCopyAll As LinkLabel
End Class
End Namespace
