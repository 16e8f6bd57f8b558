Namespace ManagerProcedureForms
Partial Class OutcomeForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase

#Region "Windows Form Designer generated code"

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    Private Sub InitializeComponent()
        Me.SuspendLayout()

        '
        'FormAccountTransactionSummaryOutcomeProps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(805, 669)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAccountTransactionSummaryOutcomeProps"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        If Me.TransactionId.Equals(Guid.Empty) Then
            Me.Text = "Регистрация нового расхода"
        Else
            Me.Text = "Свойства операции - расход"
        End If
        Me.ResumeLayout(False)
    End Sub

#End Region

End Class
End Namespace
