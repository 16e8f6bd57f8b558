Imports System.Windows.Forms

''' <summary>
''' The choice of a document's addressee (140 AddresseeForm, as the document form opens it modally and then reads
''' SelectedAddressee and SelectedValue).
''' </summary>
Public Class AddresseeChoiceTests

    <Fact>
    Public Sub OkWithNoAddresseeChosenDoesNotAcceptTheDialog()
        Using form As New CreditorClaims.AddresseeForm("Письмо", New Date(2024, 3, 1))
            form.Show()
            Dim boxes = MessageBoxes.Closed(Sub() form.AcceptButton.PerformClick())
            Assert.Single(boxes)
            Assert.Equal(DialogResult.None, form.DialogResult)
        End Using
    End Sub
End Class
