' Opens the incoming-mail card as a modal dialog. It returns the edited mail row after OK, or
' Nothing when the dialog is closed any other way.
Imports OBVEVO.Data

Namespace ManagerProcedureForms
    ''' <summary> Мост для открытия формы входящего письма </summary>
    Public Class MailInBridge
        Implements GARTARO.Data.CS.RegisterInfo.Models.IMailInBridge
        ''' <summary> Открытие карточки входящей корреспонденции </summary>
        Public Function OpenMailIn(mailInId As Guid, DocType As Guid, ownerID As Guid, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As MailDS.MailInRow Implements GARTARO.Data.CS.RegisterInfo.Models.IMailInBridge.OpenMailIn

            ' Both returns sit inside Using, so the form is disposed in every case, after the row
            ' has been read from it.
            Using f1 = New MailRegistryForms.MailInPropsForm(mailInId, DocType, ownerID, Nothing, False)
                If f1.ShowDialog(owner) = DialogResult.OK Then
                    Return f1.MailInRow
                Else
                    Return Nothing
                End If
            End Using
        End Function

    End Class


End Namespace
