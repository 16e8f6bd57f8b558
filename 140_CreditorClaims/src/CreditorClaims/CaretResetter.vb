Namespace CreditorClaims
    ''' <summary>
    ''' Puts the caret at the start of an empty masked date box once the box has taken focus (queued by
    ''' the form with BeginInvoke, as the mail forms do with Select(0, 0)).
    ''' </summary>
    Public Class CaretResetter
        Public InputBox As MaskedTextBox

        Public Sub ResetCaretPosition()
            InputBox.Select(0, 0)
        End Sub
    End Class
End Namespace
