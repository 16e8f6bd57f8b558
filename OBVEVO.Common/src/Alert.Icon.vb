Partial Public NotInheritable Class Alert

    ''' <summary>A yes/no question under the product's caption that shows the given icon, such as the program's own.</summary>
    Public Shared Function YesNo(owner As IWin32Window, message As String, icon As Icon) As Boolean
        Using dialog As New FormCustomDialog(Caption, message, "Да", "Нет", icon, 0, 0, False)
            dialog.ShowDialog(owner)
            Return dialog.CustomDialogResult = FormCustomDialog.CustomDialogResults.FirstButton
        End Using
    End Function
End Class
