Namespace OBVEVO.Common

    ''' <summary>
    ''' Asks for one value (a name, a quantity): OK returns the trimmed text, Cancel an empty string.
    ''' A value already in the list set by SetListValues is refused, so a new name is not saved twice;
    ''' the non-voting box shows only for commitment kinds.
    ''' </summary>
    Public Class FormPromptParam
        Inherits Form

        Protected ReadOnly txtParam As New TextBox With {.Location = New Point(12, 12), .Width = 360}
        Protected ReadOnly cbNonVoting As New CheckBox With {.Text = "Не голосующее", .AutoSize = True, .Location = New Point(12, 42), .Visible = False}
        Private ReadOnly _okButton As New Button With {.Text = "OK", .Location = New Point(216, 70), .Size = New Size(75, 25)}
        Private ReadOnly _cancelButton As New Button With {.Text = "Отмена", .Location = New Point(297, 70), .Size = New Size(75, 25), .DialogResult = DialogResult.Cancel}
        Private _listValues As New List(Of String)

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(384, 105)
            Controls.AddRange({txtParam, cbNonVoting, _okButton, _cancelButton})
            AcceptButton = _okButton
            CancelButton = _cancelButton
            AddHandler _okButton.Click, AddressOf OnOkClick
        End Sub

        ''' <summary>The values the new one must not repeat.</summary>
        Public Sub SetListValues(values As List(Of String))
            _listValues = If(values, New List(Of String))
        End Sub

        Private Sub OnOkClick(sender As Object, e As EventArgs)
            Dim value As String = txtParam.Text.Trim()
            If _listValues.Exists(Function(v) String.Equals(v.Trim(), value, StringComparison.CurrentCultureIgnoreCase)) Then
                MessageBox.Show(Me, "Такое значение уже есть в списке.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Shows the prompt with the caption as its title and value as the start text. nonVoting is the
        ''' box's start state and, after OK, its state; showNonVoting shows the box.
        ''' </summary>
        Public Overloads Shared Function Show(owner As IWin32Window, caption As String, value As String, ByRef nonVoting As Boolean,
                                              Optional values As List(Of String) = Nothing, Optional showNonVoting As Boolean = False) As String
            Return Show(owner, caption, value, nonVoting, False, values, showNonVoting)
        End Function

        ''' <summary>multiline gives a text box of several lines.</summary>
        Public Overloads Shared Function Show(owner As IWin32Window, caption As String, value As String, ByRef nonVoting As Boolean,
                                              multiline As Boolean, values As List(Of String), showNonVoting As Boolean) As String
            Using form As New FormPromptParam
                form.Text = caption
                form.txtParam.Text = value
                form.cbNonVoting.Checked = nonVoting
                form.cbNonVoting.Visible = showNonVoting
                If multiline Then
                    form.txtParam.Multiline = True
                    form.txtParam.Height = 60
                    form.AcceptButton = Nothing
                    form.cbNonVoting.Top += 45
                    form._okButton.Top += 45
                    form._cancelButton.Top += 45
                    form.Height += 45
                End If
                form.SetListValues(values)
                If form.ShowDialog(owner) <> DialogResult.OK Then Return String.Empty
                nonVoting = form.cbNonVoting.Checked
                Return form.txtParam.Text.Trim()
            End Using
        End Function
    End Class
End Namespace
