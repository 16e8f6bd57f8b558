Namespace ManagerProcedureForms
Partial Class AccountTransactionIncomeForm

    Private Sub InitializeComponent()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1006, 708)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        AddHandler Me.Load, AddressOf Me.HandleFormLoad
        Me.Name = "FormAccountTransactionSummaryIncomeProps"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства дохода"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
