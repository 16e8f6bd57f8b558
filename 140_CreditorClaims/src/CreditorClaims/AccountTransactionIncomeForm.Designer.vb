Namespace CreditorClaims
    Partial Public Class AccountTransactionIncomeForm

        Private Sub InitializeComponent()
            AutoScaleDimensions = New SizeF(96.0!, 96.0!)
            AutoScaleMode = AutoScaleMode.Dpi
            ClientSize = New Size(1006, 708)

            Location = New Point(0, 0)
            MaximizeBox = False
            MinimizeBox = False
            FormBorderStyle = FormBorderStyle.FixedSingle
            AddHandler Load, AddressOf OnFormLoad
            Name = "FormAccountTransactionSummaryIncomeProps"
            StartPosition = FormStartPosition.CenterParent
            DirectCast(Me, Form).Text = "Свойства дохода"

            ResumeLayout(False)
        End Sub

    End Class
End Namespace
