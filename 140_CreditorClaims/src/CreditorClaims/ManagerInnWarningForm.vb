' Warning dialog with two exits that both close it with OK. One opens the manager properties for
' the procedure. The other goes on to registration and is the only one that sets ProceedRequested.
Namespace CreditorClaims
Public Class ManagerInnWarningForm
    Dim _manProcId As Guid
    Public ProceedRequested As Boolean = False

    Public Sub New(ByVal manProcId As Guid)

        _manProcId = manProcId
        InitializeComponent()
        Me.Text = Application.ProductName
    End Sub

    Private Sub linkToFormManager_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkToFormManager.LinkClicked
        Using frmRegistr As New FormManagerProps(_manProcId, False)
            Dim res As DialogResult = frmRegistr.ShowDialog()
            If res = Windows.Forms.DialogResult.OK Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End Using

    End Sub

    Private Sub btnToRegProcedure_Click(sender As Object, e As EventArgs) Handles btnToRegProcedure.Click
        ' Callers tell the two OK outcomes apart by this flag, because the link path leaves it
        ' False.
        ProceedRequested = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
End Namespace
