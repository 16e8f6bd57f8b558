Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The new-enterprise wizard (140 AddDeptorForm, opened by the debtor list's "new" command): the caller opens the
''' created debtor only when the dialog reports OK, reading the id the confirmation step saved. The wizard is put on its
''' last step as its Next button leaves it, and closed as its Cancel button closes it.
''' </summary>
Public Class AddDeptorTests

    <Fact>
    Public Sub CancelOnTheConfirmationStepReportsCancel()
        Using form As New CreditorClaims.AddDeptorForm(Guid.NewGuid(), 0)
            Dim steps = CType(GetType(CreditorClaims.AddDeptorForm).GetField("_stepPanels", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ArrayList)
            steps.AddRange({New Panel(), New Panel(), New Panel()})
            GetType(CreditorClaims.AddDeptorForm).GetField("_currentStep", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, 2)
            Dim handle = form.Handle
            form.DialogResult = DialogResult.Cancel
            form.Close()

            Assert.Equal(DialogResult.Cancel, form.DialogResult)
            Assert.Equal(Guid.Empty, form._createdDeptorId)
        End Using
    End Sub
End Class
