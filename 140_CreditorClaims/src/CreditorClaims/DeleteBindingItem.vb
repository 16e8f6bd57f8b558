' A single row in the debtor binding list. It shows a name and a delete link, and keeps the debtor
' and contact Guids it was created with. Clicking the link deletes that debtor–contact record and
' then raises DeleteItemEvent so the owning list can rebuild itself.
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class DeleteBindingItem
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub DeleteItemHandler()

    Public Event DeleteItemEvent As DeleteItemHandler

    Private ProcedureName As String
    Private _deptorId As Guid = Guid.Empty
    Private _contactId As Guid = Guid.Empty

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм
        InitializeComponent()

        ' Runs before the overloaded constructor assigns its fields.
        GoogleAnalytics.Instance().SendScreen(Text)

    End Sub

    Public Sub New(ByVal CustomerName As String, ByVal deptorId As Guid, ByVal contactId As Guid)
        ' Chaining to New() runs designer setup and the screen report first.
        Me.New()
        ProcedureName = CustomerName
        _deptorId = deptorId
        _contactId = contactId

    End Sub

    Private Sub DeleteBindingItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.RefreshControls()
    End Sub

    Private Sub RefreshControls()

        Me.lblDocumentName.Text = ProcedureName

    End Sub

    Private Sub linkDelete_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkDelete.LinkClicked
        DeptorContactsBO.Delete(_deptorId, _contactId)
        ' Not raised if Delete throws.
        RaiseEvent DeleteItemEvent()
    End Sub
End Class
End Namespace
