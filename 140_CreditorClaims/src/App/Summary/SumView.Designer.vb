Namespace App.Summary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SumView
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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel
        Me.lblSumText = New System.Windows.Forms.Label
        Me.lblSum = New System.Windows.Forms.Label
        Me.lblRubText = New System.Windows.Forms.Label
        Me.tlpPercent = New System.Windows.Forms.TableLayoutPanel
        Me.lblPercent = New System.Windows.Forms.Label
        Me.lblBeginPercentText = New System.Windows.Forms.Label
        Me.lblEndPercentText = New System.Windows.Forms.Label
        Me.pbCopy = New System.Windows.Forms.PictureBox
        Me.tlpMain.SuspendLayout()
        Me.tlpPercent.SuspendLayout()
        CType(Me.pbCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.ColumnCount = 5
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpMain.Controls.Add(Me.lblSumText, 0, 0)
        Me.tlpMain.Controls.Add(Me.lblSum, 1, 0)
        Me.tlpMain.Controls.Add(Me.lblRubText, 2, 0)
        Me.tlpMain.Controls.Add(Me.tlpPercent, 3, 0)
        Me.tlpMain.Controls.Add(Me.pbCopy, 4, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 1
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpMain.Size = New System.Drawing.Size(160, 16)
        Me.tlpMain.TabIndex = 0
        '
        'lblSumText
        '
        Me.lblSumText.AutoSize = True
        Me.lblSumText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSumText.Location = New System.Drawing.Point(0, 0)
        Me.lblSumText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSumText.Name = "lblSumText"
        Me.lblSumText.Size = New System.Drawing.Size(44, 16)
        Me.lblSumText.TabIndex = 0
        Me.lblSumText.Text = "Сумма:"
        Me.lblSumText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSum
        '
        Me.lblSum.AutoSize = True
        Me.lblSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSum.Location = New System.Drawing.Point(46, 0)
        Me.lblSum.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSum.Name = "lblSum"
        Me.lblSum.Size = New System.Drawing.Size(28, 16)
        Me.lblSum.TabIndex = 1
        Me.lblSum.Text = "0,00"
        Me.lblSum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRubText
        '
        Me.lblRubText.AutoSize = True
        Me.lblRubText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRubText.Location = New System.Drawing.Point(76, 0)
        Me.lblRubText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblRubText.Name = "lblRubText"
        Me.lblRubText.Size = New System.Drawing.Size(27, 16)
        Me.lblRubText.TabIndex = 2
        Me.lblRubText.Text = "руб."
        Me.lblRubText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpPercent
        '
        Me.tlpPercent.AutoSize = True
        Me.tlpPercent.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpPercent.ColumnCount = 3
        Me.tlpPercent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpPercent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpPercent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpPercent.Controls.Add(Me.lblPercent, 1, 0)
        Me.tlpPercent.Controls.Add(Me.lblBeginPercentText, 0, 0)
        Me.tlpPercent.Controls.Add(Me.lblEndPercentText, 2, 0)
        Me.tlpPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPercent.Location = New System.Drawing.Point(103, 0)
        Me.tlpPercent.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPercent.Name = "tlpPercent"
        Me.tlpPercent.RowCount = 1
        Me.tlpPercent.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpPercent.Size = New System.Drawing.Size(41, 16)
        Me.tlpPercent.TabIndex = 3
        '
        'lblPercent
        '
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPercent.Location = New System.Drawing.Point(10, 0)
        Me.lblPercent.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(21, 16)
        Me.lblPercent.TabIndex = 2
        Me.lblPercent.Text = "0%"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBeginPercentText
        '
        Me.lblBeginPercentText.AutoSize = True
        Me.lblBeginPercentText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBeginPercentText.Location = New System.Drawing.Point(0, 0)
        Me.lblBeginPercentText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblBeginPercentText.Name = "lblBeginPercentText"
        Me.lblBeginPercentText.Size = New System.Drawing.Size(10, 16)
        Me.lblBeginPercentText.TabIndex = 0
        Me.lblBeginPercentText.Text = "("
        Me.lblBeginPercentText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEndPercentText
        '
        Me.lblEndPercentText.AutoSize = True
        Me.lblEndPercentText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEndPercentText.Location = New System.Drawing.Point(31, 0)
        Me.lblEndPercentText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblEndPercentText.Name = "lblEndPercentText"
        Me.lblEndPercentText.Size = New System.Drawing.Size(10, 16)
        Me.lblEndPercentText.TabIndex = 1
        Me.lblEndPercentText.Text = ")"
        Me.lblEndPercentText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbCopy
        '
        Me.pbCopy.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pbCopy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbCopy.Location = New System.Drawing.Point(144, 0)
        Me.pbCopy.Margin = New System.Windows.Forms.Padding(0)
        Me.pbCopy.Name = "pbCopy"
        Me.pbCopy.Size = New System.Drawing.Size(16, 16)
        Me.pbCopy.TabIndex = 4
        Me.pbCopy.TabStop = False
        '
        'UCViewSum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tlpMain)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCViewSum"
        Me.Size = New System.Drawing.Size(160, 16)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpPercent.ResumeLayout(False)
        Me.tlpPercent.PerformLayout()
        CType(Me.pbCopy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSumText As System.Windows.Forms.Label
    Friend WithEvents lblSum As System.Windows.Forms.Label
    Friend WithEvents lblRubText As System.Windows.Forms.Label
    Friend WithEvents tlpPercent As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents lblBeginPercentText As System.Windows.Forms.Label
    Friend WithEvents lblEndPercentText As System.Windows.Forms.Label
    Friend WithEvents pbCopy As System.Windows.Forms.PictureBox

End Class
End Namespace
