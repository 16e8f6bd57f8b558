Imports System.Reflection
Imports System.Windows.Forms
Imports OBVEVO.Data

''' <summary>
''' The recipients count under the mail registry's grid (140 MailRegistryForm.UpdateTotals).
''' </summary>
Public Class MailRegistryTotalsTests

    <Fact>
    Public Sub ElevenRecipientsLeftAfterADeletionTakeTheGenitivePlural()
        Dim mails As New MailOutDS()
        For i As Integer = 1 To 12
            Dim row = mails.MailOut.NewMailOutRow()
            row.mail_id = Guid.NewGuid()
            row.mail_weight = "20"
            row.mail_description_summ = 0D
            mails.MailOut.AddMailOutRow(row)
        Next
        mails.AcceptChanges()
        ' A mail taken out of the registry is only marked Deleted until the registry is saved.
        mails.MailOut(0).Delete()
        Dim formType = GetType(MailRegistryForms.MailRegistryForm)
        Using form As New MailRegistryForms.MailRegistryForm()
            formType.GetField("_mailOutDataSet", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, mails)
            formType.GetMethod("UpdateTotals", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
            Dim label = DirectCast(formType.GetProperty("lblRecipientsCount", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Label)
            Assert.Equal("11 адресатов", label.Text)
        End Using
    End Sub
End Class
