Namespace Validation

    Partial Public Class ValidationContext

        ''' <summary>Marks the field when it holds text that is no OGRN (the debtor and contact forms).</summary>
        Public Sub ValidateOGRN(ctl As Control)
            If ctl.Text.Trim() = String.Empty OrElse ValidateOGRN(ctl.Text.Trim()) Then MarkValid(ctl) Else MarkError(ctl, "Неверный ОГРН")
        End Sub

    End Class

End Namespace
