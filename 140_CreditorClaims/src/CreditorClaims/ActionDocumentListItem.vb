' Shows one row of the document list: a document's name and, for custom rows only, a delete link.
' The constructor copies the needed fields from an ActionDocumentRow, and Load puts them on
' screen. A delete removes the link, logs it and raises DeleteItemEvent so the parent list
' rebuilds.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Logs
Namespace CreditorClaims
Public Class ActionDocumentListItem
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        '
        ' Требуется для поддержки конструктора форм Windows.Forms
        '
        Me.InitializeComponent()

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#Region " Fields"
    Public Delegate Sub DeleteItemHandler()
    Public Event DeleteItemEvent As DeleteItemHandler
    Private _documentName As String
    Private procedureID As Guid = Guid.Empty
    Private actionID As Guid = Guid.Empty
    Private documentID As Guid = Guid.Empty
    Private _custom As Boolean
#End Region

    Sub New(ByVal row As ActionDocumentDS.ActionDocumentRow)
        Me.New()

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336, 336)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        Me._documentName = row.d_name
        Me.procedureID = row.procedure_id
        Me.actionID = row.action_id
        Me.documentID = row.document_id
        Me._custom = row.custom
        ' Only custom rows, the deletable ones, take a tab stop.
        Me.TabStop = _custom

    End Sub

    Private Sub ActionDocumentListItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DrawForm()
    End Sub

    Private Sub DrawForm()
        lblDocumentName.Text = _documentName
        linkDelete.Visible = _custom
    End Sub

    Private Sub linkDelete_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkDelete.LinkClicked
        ' The row is fetched before Delete so the log receives the link as it stood before
        ' removal; FirstOrDefault gives Nothing when no row matches this action and procedure.
        Dim result = ActionDocumentBO.GetByDocumentId(Me.documentID, Nothing).ActionDocument.FirstOrDefault(Function(r) r.action_id = Me.actionID AndAlso r.procedure_id = Me.procedureID)
        ActionDocumentBO.Delete(Me.procedureID, Me.actionID, Me.documentID)
        ActionDocumentLogger.LogDocumentAction(result, ActionType.DeleteRecord)
        ' The parent list handles this by reloading all of its items.
        RaiseEvent DeleteItemEvent()
    End Sub

End Class
End Namespace
