' Opens the incoming-mail properties form modally for the given mail, template and parent ids. It
' returns the edited row when the user confirms with OK, or Nothing otherwise. The form is
' disposed on both paths.
Namespace CreditorClaims
    Public Class MailInBridge
        Implements GARTARO.Data.CS.RegisterInfo.Models.IMailInBridge

        Public Function OpenMailIn(ByVal IdMailIn As Guid, ByVal IdMailInTemplate As Guid, ByVal parentId As Guid, Optional ByVal Owner As System.Windows.Forms.IWin32Window = Nothing) As OBVEVO.Data.MailDS.MailInRow Implements GARTARO.Data.CS.RegisterInfo.Models.IMailInBridge.OpenMailIn

            Using fmPI As New MailRegistryForms.MailInPropsForm(IdMailIn, IdMailInTemplate, parentId, Nothing, False)

                If fmPI.ShowDialog(Owner) = DialogResult.OK Then
                    Return fmPI.MailInRow
                End If
            End Using

            Return Nothing
        End Function

    End Class
End Namespace
