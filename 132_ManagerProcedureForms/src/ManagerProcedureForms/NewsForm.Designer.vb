Namespace ManagerProcedureForms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class NewsForm
        Inherits System.Windows.Forms.Form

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

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewsForm))
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.lblNewsTitle = New System.Windows.Forms.Label()
            Me.htmlNews = New System.Windows.Forms.WebBrowser()
            Me.SuspendLayout()
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(414, 355)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "Закрыть"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'lblNewsTitle
            '
            Me.lblNewsTitle.AutoSize = True
            Me.lblNewsTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblNewsTitle.Location = New System.Drawing.Point(9, 12)
            Me.lblNewsTitle.Margin = New System.Windows.Forms.Padding(3)
            Me.lblNewsTitle.Name = "lblNewsTitle"
            Me.lblNewsTitle.Size = New System.Drawing.Size(99, 20)
            Me.lblNewsTitle.TabIndex = 3
            Me.lblNewsTitle.Text = "Заголовок"
            '
            'htmlNews
            '
            Me.htmlNews.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.htmlNews.Location = New System.Drawing.Point(12, 38)
            Me.htmlNews.MinimumSize = New System.Drawing.Size(20, 20)
            Me.htmlNews.Name = "htmlNews"
            Me.htmlNews.Size = New System.Drawing.Size(477, 311)
            Me.htmlNews.TabIndex = 4
            '
            'News
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(501, 390)
            Me.Controls.Add(Me.htmlNews)
            Me.Controls.Add(Me.lblNewsTitle)
            Me.Controls.Add(Me.btnCancel)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(517, 427)
            Me.Name = "News"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Новость от компании"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblNewsTitle As System.Windows.Forms.Label
        Friend WithEvents htmlNews As System.Windows.Forms.WebBrowser
    End Class
End Namespace
