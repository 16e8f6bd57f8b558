Namespace ManagerProcedureForms
Partial Class PlaceholderTextBox
    Inherits TextBox

    Private WithEvents PlaceHolderLabel As Label

    Private Sub InitializeComponent()
        Me.PlaceHolderLabel = New Label()
        Me.SuspendLayout()
        ' 
        ' PlaceHolderLabel
        ' 
        Me.PlaceHolderLabel.AutoSize = False
        Me.PlaceHolderLabel.Location = New Point(Me.Padding.Left, Me.Padding.Top)
        Me.PlaceHolderLabel.Name = "PlaceHolderLabel"
        Me.PlaceHolderLabel.Size = New Size(Me.Width, 23)
        Me.PlaceHolderLabel.ForeColor = Color.Gray
        Me.PlaceHolderLabel.TabIndex = 0
        Me.PlaceHolderLabel.Visible = False
        Me.PlaceHolderLabel.Text = PlaceHolder
        AddHandler Me.PlaceHolderLabel.Click, AddressOf Me.PlaceHolderLabel_Click
        ' 
        ' PlaceholderTextBox
        ' 
        Me.ResumeLayout(False)
        Me.Controls.Add(Me.PlaceHolderLabel)
    End Sub

End Class
End Namespace
