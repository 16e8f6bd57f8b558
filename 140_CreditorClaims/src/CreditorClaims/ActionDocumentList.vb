' Lists the documents linked to one action of a procedure and lets the user link more. SetContext,
' or the constructor that takes the IDs, stores the procedure and action IDs. Both SetContext and
' the Load event call ShowDocuments, which reloads the rows, filters and de-duplicates them, and
' lays out one ActionDocumentListItem per document in pnlItems. Adding goes through a lookup
' dialog and AddDocumentToActionDefinition. Deleting happens inside an item, whose DeleteItemEvent
' makes this control reload. After either change the shared DocumentsChangeEvent is raised.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Logs
Namespace CreditorClaims
Public Class ActionDocumentList
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        '
        ' Требуется для поддержки конструктора форм Windows.Forms
        '
        Me.InitializeComponent()

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Delegate Sub DocumentsChangedHandler()
    ''' <summary>
    ''' Shared, so a handler attached once hears changes from every instance of this control.
    ''' </summary>
    Public Shared Event DocumentsChangeEvent As DocumentsChangedHandler

    Private _procedureID As Guid = Guid.Empty
    Private _defid As Guid = Guid.Empty
    Private _custom As Boolean
    Private _itemsList As New ArrayList
    Private _documentsList As New ArrayList

    ''' <summary>
    ''' Stays zero until SetContext sets it; ShowDocuments multiplies the row step by it.
    ''' </summary>
    Dim _scale As Double

    Sub New(ByVal procedureID As Guid, ByVal defid As Guid)
        Me.New()
        _procedureID = procedureID
        _defid = defid

        ' Add Docs to this event
        Me.gbDocumets.Controls.Add(Me.pnlItems)
    End Sub

    Public Sub SetContext(ByVal procedureID As Guid, ByVal defid As Guid, ByVal custom As Boolean)
        _procedureID = procedureID
        _defid = defid
        _custom = custom
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336, 336)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        ' With the 336 set above, 336 / 96 gives 3.5, so each row step in ShowDocuments becomes
        ' CInt(18 * 3.5) = 63 pixels.
        _scale = Me.AutoScaleDimensions.Height / 96

        ' Draw form
        ShowDocuments()
    End Sub

    Private Sub ActionDocumentList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ShowDocuments()
    End Sub

    Private Sub ShowDocuments()
        Dim ds As ActionDocumentDS
        ' Load documents list
        If _procedureID = System.Guid.Empty Or _defid = System.Guid.Empty Then ds = New ActionDocumentDS Else ds = ActionDocumentBO.GetByAction(_procedureID, _defid)

        ' Clear documents list
        _documentsList.Clear()

        ' The count covers only Confirm, Request and GroupLetter rows, taken before the
        ' building-group filter and de-duplication below, so it only chooses between showing the
        ' label and showing the panel.
        If ShowLabels(ds) = 0 Then
            IsDocumentsExist = False
            Exit Sub
        Else
            ' Old items are removed only on this branch; on the zero branch the panel is just
            ' hidden.
            ClearListItems()
            IsDocumentsExist = True
        End If

        Dim position As Integer = 0
        Dim step_ As Integer = CInt(18 * _scale)

        ' The panel stays hidden while items are added and is shown again at the end of the
        ' rebuild.
        Me.pnlItems.Visible = False

        Dim actionDocumnets = (From items As ActionDocumentDS.ActionDocumentRow In ds.ActionDocument.Rows
                              Where _custom OrElse Not DocumentGroupBO.DocumentsOnBuildings.Contains(items.d_documentgroup_id)).ToList


        ' Keeps one row per document_id, the first in dataset order, so a document linked twice
        ' yields one item.
        Dim actionDocumnetsGroup = actionDocumnets.GroupBy(Function(items) items.document_id).Select(Function(items) items.First).ToList

        Dim x As ActionDocumentListItem
        For Each item In actionDocumnetsGroup
            If item.doctype = DocumentType.Confirm OrElse item.doctype = DocumentType.Request OrElse item.doctype = DocumentType.GroupLetter Then
                If _custom OrElse Not DocumentGroupBO.DocumentsOnBuildings.Contains(item.d_documentgroup_id) Then
                    x = New ActionDocumentListItem(item)
                    Me.pnlItems.Controls.Add(x)
                    ' A delete inside the item calls back here, so the list is rebuilt and the
                    ' change announced.
                    AddHandler x.DeleteItemEvent, AddressOf DeleteDocumentHandler
                    x.Width = pnlItems.Width
                    ' Items stack downward by index; for example, the third item sits at 2 * 63 =
                    ' 126 pixels when the scale is 3.5.
                    x.Location = New System.Drawing.Point(0, position * CInt(step_))
                    x.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                    ' Add ActionDocument_id
                    _documentsList.Add(item.document_id)
                    position += 1
                End If
            End If
        Next

        Me.pnlItems.Visible = True
    End Sub

    Private WriteOnly Property IsDocumentsExist() As Boolean
        Set(ByVal value As Boolean)
            Me.lblNoDocuments.Visible = Not value
            Me.pnlItems.Visible = value
        End Set
    End Property

    Private Function ShowLabels(ByVal ds As ActionDocumentDS) As Integer
        Dim counts As Integer = 0
        For Each row As ActionDocumentDS.ActionDocumentRow In ds.ActionDocument.Rows
            If row.doctype = DocumentType.Confirm OrElse row.doctype = DocumentType.Request OrElse row.doctype = DocumentType.GroupLetter Then
                counts = counts + 1
            End If
        Next
        Return counts
    End Function

    Private Sub ClearListItems()
        pnlItems.Controls.Clear()
    End Sub

    Private Sub DeleteDocumentHandler()
        ShowDocuments()
        ' The reload comes before the event, so listeners run after this list is current.
        RaiseEvent DocumentsChangeEvent()
    End Sub

    Private Sub linkNewDocument_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkNewDocument.LinkClicked
        ClearSelectedItems()
        ' The dialog is modal to the parent form, and nothing is added unless it returns OK.
        Dim createDocumentForm As DocumentLookupForm = New DocumentLookupForm(_procedureID, Me.linkNewDocument, TemplateListControl.DocumentMode.DocumentAdd)
        If createDocumentForm.ShowDialog(Me.ParentForm) = DialogResult.OK Then
            AddDocumentToActionDefinition(_defid, createDocumentForm.DocumentID)
            ' The add is logged with this action's row of the document, looked up after the add.
            Dim result = ActionDocumentBO.GetByDocumentId(createDocumentForm.DocumentID, Nothing).ActionDocument.FirstOrDefault(Function(r) r.action_id = _defid AndAlso r.procedure_id = _procedureID)
            ActionDocumentLogger.LogDocumentAction(result, ActionType.CreateRecord)
        End If
    End Sub

    Private Sub ClearSelectedItems()
        _itemsList.Clear()
    End Sub

    Private Sub ActionDocumentList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    Private Sub AddDocumentToActionDefinition(ByVal defid As Guid, ByVal documentID As Guid)
        ' The wait cursor is restored in Finally even if the add throws.
        Cursor = Cursors.WaitCursor
        Try
            Dim errorMessage As String = Nothing
            If ActionDocumentBO.AddDocumentToAction(_procedureID, defid, documentID, errorMessage) Then
                ' On success, listeners are told before the list is redrawn, which is the reverse
                ' of the delete path.
                RaiseEvent DocumentsChangeEvent()
                ShowDocuments()
            Else
                ' A failed add that returns no message gives the user no feedback.
                If Not String.IsNullOrEmpty(errorMessage) Then
                    Alert.Warning(Me, errorMessage)
                End If
            End If
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
