' Loads data lazily, sets up construction and DPI scaling, and supplies helper predicates for the
' action edit form. Both constructors fill the same id fields (_procedureId, _managerId,
' _procedureId2, ContextId, ItemId, FolderId) that later members read: ProcedureCache fetches by
' the manager, procedure and context triple, and RebuildRecipients and the dialog methods pass
' these ids on. The dialog methods share _generationContext, _generator and ctlParamGrid. Each of
' them ends by calling NotifyParamCellsChanged so the grid reflects what the dialog wrote. The
' kind predicates check whether the workspace State's current item id is in a fixed GUID list,
' while IsSpecialItem checks the constructor's ItemId instead.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports


Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits Form

    ''' <summary>
    ''' Loaded once on first read and then reused from _managerProcedureData. If GetById returns
    ''' Nothing, the lookup is repeated on every read. It needs _managerId, _procedureId2 and
    ''' ContextId to be set, which both constructors do before anything else can read it.
    ''' </summary>
    Private ReadOnly Property ProcedureCache As ManagerProcedureDS
        Get
            If _managerProcedureData Is Nothing Then
                _managerProcedureData = OBVEVO.Data.BO.ManagerProcedureBO.GetById(_managerId, _procedureId2, ContextId)
            End If
            Return _managerProcedureData
        End Get
    End Property
    ''' <summary>
    ''' DirectCast throws InvalidCastException if the shared controller instance is not a
    ''' MainController, so this property only works in a host whose controller is MainController.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' A document already held in _currentDocument takes priority. Otherwise the document is looked
    ''' up again from the current item on every read and is not cached.
    ''' </summary>
    Public ReadOnly Property GetSelectedDocument As DocumentDS.DocumentRow
        Get
            If _currentDocument Is Nothing Then
                ' The null-conditional chain gives an empty Nullable when State, StateT or
                ' CurrentItemT is missing, so a missing link returns Nothing instead of throwing.
                Dim documentId = State?.StateT?.CurrentItemT?.Id
                If Not documentId.HasValue Then
                    Return Nothing
                End If
                ' FirstOrDefault returns Nothing when the fetched dataset has no Document row.
                Return BO.DocumentBO.GetById(State.StateT.CurrentItemT.Id).Document.FirstOrDefault()
            End If
            Return _currentDocument
        End Get
    End Property

    ''' <summary>
    ''' Builds the form from a manager-procedure id and derives the manager, procedure and context
    ''' ids from its record. Only this constructor creates _tracker and sets _onCompleted and
    ''' _contextName; the other constructor leaves them at their defaults.
    ''' </summary>
    Public Sub New(ByVal pManProcId As Guid, ByVal pActionId As Guid, ByVal pItemId As Guid, ByRef pOwner As Form, Optional ByVal pPortalAssigned As Boolean = True, Optional ByVal pFolderId As Guid = Nothing, Optional ByVal pOnCompleted As Action(Of ActionEditForm) = Nothing, Optional ByVal pContextName As String = "")
        Me.New()
        Me.AutoScaleDimensions =
                New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ' ApplyScale runs right after Me.New() and the autoscale settings, because it resizes
        ' tabProps and ctlParamGrid.
        ApplyScale()

        ' Comparing a Guid to Nothing tests it against Guid.Empty. An omitted or empty folder id
        ' therefore becomes the id that ConvertLongToGuid(1) returns.
        If pFolderId = Nothing Then
            pFolderId = Util.ConvertLongToGuid(1)
        End If

        Me._procedureId = pManProcId
        ' Indexing ManagerProcedure(0) throws when no record exists for pManProcId, so the id must
        ' refer to an existing record.
        With OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(pManProcId).ManagerProcedure(0)
            Me._managerId = .manager_id
            Me._procedureId2 = .procedure_id
            Me.ContextId = .deptor_id
        End With
        Me._actionId = pActionId
        Me.ItemId = pItemId
        Me.FolderId = pFolderId
        Me.IsBuilder = OBVEVO.Data.BO.DeptorBO.IsBuilder(Me.ContextId, Nothing)
        _tracker = New MailOutCreator(Me, pManProcId)
        PortalAssigned = pPortalAssigned
        ParentForm = pOwner
        Me._onCompleted = pOnCompleted
        _contextName = pContextName

        ' The project group is resolved from the same manager-procedure id that is stored in
        ' _procedureId.
        _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(pManProcId, Nothing)

    End Sub

    ''' <summary>
    ''' Builds the form from the manager, procedure and context triple and resolves the
    ''' manager-procedure id from it. Note the naming: _procedureId ends up holding manproc_id,
    ''' while _procedureId2 holds the procedure id.
    ''' </summary>
    Public Sub New(ByVal pManagerId As Guid, ByVal pProcedureId As Guid, ByVal pContextId As Guid, ByVal pActionId As Guid, ByVal pItemId As Guid, ByRef pOwner As Form, Optional ByVal pPortalAssigned As Boolean = True, Optional ByVal pFolderId As Guid = Nothing)
        Me.New()
        Me.AutoScaleDimensions =
                New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ApplyScale()

        Me._managerId = pManagerId
        Me._procedureId2 = pProcedureId
        Me.ContextId = pContextId
        If pFolderId = Nothing Then
            pFolderId = Util.ConvertLongToGuid(1)
        End If
        ' As in the first constructor, ManagerProcedure(0) throws if the triple matches no record.
        Me._procedureId = OBVEVO.Data.BO.ManagerProcedureBO.GetById(_managerId, _procedureId2, ContextId).ManagerProcedure(0).manproc_id
        Me._actionId = pActionId
        Me.ItemId = pItemId
        Me.FolderId = pFolderId
        Me.IsBuilder = OBVEVO.Data.BO.DeptorBO.IsBuilder(Me.ContextId, Nothing)
        PortalAssigned = pPortalAssigned
        ParentForm = pOwner

        ' _procedureId now holds the resolved manproc_id, so both constructors look up the project
        ' group by the same kind of id.
        _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_procedureId, Nothing)
    End Sub

#Region "Scale Form"
    ''' <summary>
    ''' Scales the tab header size and the grid's header and data row heights by _dpiScale. For
    ''' example, at a scale of 1.5 each 30-pixel row becomes 45. When the scale equals 1, nothing
    ''' changes and the designer sizes are kept.
    ''' </summary>
    Private Sub ApplyScale()
        If Not _dpiScale.Equals(1) Then
            Dim width As Integer = tabProps.ItemSize.Width
            Dim height As Integer = tabProps.ItemSize.Height
            tabProps.ItemSize = New Size(width * _dpiScale, height * _dpiScale)
            CType(ctlParamGrid.Grid.FixedHeaderRows(0), OBVEVO.UIBase.MyColumnManagerRow).Height = 30 * _dpiScale
            ctlParamGrid.Grid.DataRowTemplate.Height = 30 * _dpiScale
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Изменение значения в xml параметрах для почтовых адресов
    ''' </summary>
    Private Sub RebuildRecipients() Handles ctlArchiveGrid.CurrentCellChanged
        ' When FindDocumentProps finds no props row, the recipient list in _generationContext is
        ' left as it was, but the AcceptChanges call at the end still runs.
        Dim props = FindDocumentProps(Nothing)
        If props IsNot Nothing Then
            Dim mailOutList = New List(Of OBVEVO.RecipientsSerialization.RecipientsModel)
            ' The court sender is added first, and then the debtor sender, so the described list
            ' keeps that order. Either sender is skipped when its builder returns Nothing.
            Dim s1 = RecipientsBuilder.GetCourtSender(_procedureId)
            If s1 IsNot Nothing Then mailOutList.Add(s1)
            ' The debtor sender is considered only when the recipient is selectable for this item
            ' and procedure id.
            If RecipientsBuilder.IsRecipientSelectable(ItemId, _procedureId2) Then
                Dim s2 = RecipientsBuilder.GetDebtorSender(ContextId)
                If s2 IsNot Nothing Then mailOutList.Add(s2)
            End If
            ' The array is stored in the generation context before it is described, so the props
            ' value always matches the list the context holds.
            _generationContext.mailOutList = mailOutList.ToArray
            props.value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
        End If
        ' Commits the edited props rows so the Props table does not report the recipient change as
        ' pending. This line requires _generationContext.paramCache to exist even when no props
        ' row was found.
        _generationContext.paramCache.Props.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Opens MasterDialogs on the grid row at rowIndex and passes the row's current "value" cell as
    ''' the starting value. The first template is given as the initial selection and the full
    ''' collection as the choices. rowIndex must be a valid data row index.
    ''' </summary>
    Public Sub ShowIdListDialog(ByVal documentID As String, ByVal docTemplates As ICollection(Of Guid), ByVal rowIndex As Integer)
        Dim md As New OBVEVO.Reports.MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
        md.SetList(documentID, docTemplates(0), docTemplates)
        md.Dialog.Close()
        NotifyParamCellsChanged()
    End Sub
    ''' <summary>
    ''' Takes the same steps, with the same arguments, as ShowIdListDialog.
    ''' </summary>
    Public Sub ShowIdListDialogLegacy(ByVal documentID As String, ByVal docTemplates As ICollection(Of Guid), ByVal rowIndex As Integer)
        Dim md As New OBVEVO.Reports.MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
        md.SetList(documentID, docTemplates(0), docTemplates)
        md.Dialog.Close()
        NotifyParamCellsChanged()
    End Sub


    ''' <summary>
    ''' members(0) on an IList throws when the list is empty, so at least one member must be
    ''' supplied.
    ''' </summary>
    Public Sub ShowMemberListDialog(ByVal documentID As String, ByVal members As IList(Of OBVEVO.Domain.CreditorMeetings.Document.PrintMemberInfo), ByVal rowIndex As Integer)
        Dim md As New OBVEVO.Reports.MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
        md.SetList(documentID, members(0), members)
        ' The dialog is closed once SetList has returned, and the parameter grid is then refreshed
        ' from what the dialog wrote.
        md.Dialog.Close()
        NotifyParamCellsChanged()
    End Sub

    ''' <summary>
    ''' Returns a new fixed array on every call. Several of these ids also appear in the
    ''' IsItemOfKindA and IsItemOfKindD lists.
    ''' </summary>
    Private Function GetHiddenFormIds() As Guid()
        Return New Guid() {New Guid("{00000032-0000-0000-0000-000000000000}"), New Guid("{00000036-0000-0000-0000-000000000000}"),
                           New Guid("{0000004C-0000-0000-0000-000000000000}"), New Guid("{000000BA-0000-0000-0000-000000000000}"),
                           New Guid("{000000BB-0000-0000-0000-000000000000}"), New Guid("{000000CF-0000-0000-0000-000000000000}"),
                           New Guid("{000000D0-0000-0000-0000-000000000000}"), New Guid("{000000DD-0000-0000-0000-000000000000}"),
                           New Guid("{000001AD-0000-0000-0000-000000000000}"), New Guid("{000001AE-0000-0000-0000-000000000000}"),
                           New Guid("{000001B1-0000-0000-0000-000000000000}"), New Guid("{000001B2-0000-0000-0000-000000000000}"),
                           New Guid("{000001B3-0000-0000-0000-000000000000}"), New Guid("{000001B4-0000-0000-0000-000000000000}"),
                           New Guid("{000001BC-0000-0000-0000-000000000000}"), New Guid("{000001CD-0000-0000-0000-000000000000}"),
                           New Guid("{0000006B-0000-0000-0000-000000000000}"), New Guid("{0000006C-0000-0000-0000-000000000000}"),
                           New Guid("{000000A3-0000-0000-0000-000000000000}"), New Guid("{000001BF-0000-0000-0000-000000000000}")}
    End Function

    ''' <summary>
    ''' Every kind predicate returns False when State or its current item is missing. Otherwise it
    ''' tests the current item id with Contains against a new array built on each call.
    ''' </summary>
    Private Function IsItemOfKindA() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{0000004C-0000-0000-0000-000000000000}"), New Guid("{0000006D-0000-0000-0000-000000000000}"),
                           New Guid("{00000032-0000-0000-0000-000000000000}"), New Guid("{0000006B-0000-0000-0000-000000000000}"),
                           New Guid("{000001CD-0000-0000-0000-000000000000}"), New Guid("{000001B3-0000-0000-0000-000000000000}"),
                           New Guid("{000001B4-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    ''' <summary>
    ''' True only for the two listed ids.
    ''' </summary>
    Private Function IsItemOfKindB() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{000001B7-0000-0000-0000-000000000000}"), New Guid("{000000D8-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    Private Function IsItemOfKindC() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{000000D9-0000-0000-0000-000000000000}"), New Guid("{000028F3-0000-0000-0000-000000000000}"),
                           New Guid("{0000286F-0000-0000-0000-000000000000}"), New Guid("{000028E1-0000-0000-0000-000000000000}"),
                           New Guid("{000028FE-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    ''' <summary>
    ''' Every id in this list is also in GetHiddenFormIds.
    ''' </summary>
    Private Function IsItemOfKindD() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{000000BA-0000-0000-0000-000000000000}"), New Guid("{000000BB-0000-0000-0000-000000000000}"),
                           New Guid("{000000CF-0000-0000-0000-000000000000}"), New Guid("{000001BC-0000-0000-0000-000000000000}"),
                           New Guid("{000000DD-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    ''' <summary>
    ''' FirstOrDefault means a missing record gives False here, whereas the constructors throw on a
    ''' missing record.
    ''' </summary>
    Private Function IsIoManager() As Boolean
        Dim oprocedure = ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure.FirstOrDefault()
        If oprocedure IsNot Nothing Then
            Return oprocedure.is_iomanager
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when any account row has a non-null account_type equal to 1. The loop does not
    ''' stop early, so all rows are scanned. No accounts gives False.
    ''' </summary>
    Private Function HasCashAccount() As Boolean
        Dim accounts = DeptorAccountBO.GetByDeptorId(ContextId, Nothing)
        Dim haloan As Boolean = False
        If accounts.DeptorAccount.Count > 0 Then
            For Each d As DeptorAccountDS.DeptorAccountRow In accounts.DeptorAccount
                ' Isaccount_typeNull is checked first because reading a null column in a typed
                ' dataset row throws instead of returning a value.
                If Not d.Isaccount_typeNull AndAlso d.account_type = 1 Then
                    haloan = True
                End If
            Next
        End If
        Return haloan
    End Function

    ''' <summary>
    ''' Checks the constructor's ItemId rather than the State's current item. Or does not
    ''' short-circuit, so all three conversions run on each call.
    ''' </summary>
    Private Function IsSpecialItem() As Boolean
        Dim hide As Boolean = False
        If ItemId = OBVEVO.Common.Util.ConvertLongToGuid(10610) _
            Or ItemId = OBVEVO.Common.Util.ConvertLongToGuid(10613) _
            Or ItemId = OBVEVO.Common.Util.ConvertLongToGuid(10614) Then
            hide = True
        End If
        Return hide
    End Function

    ''' <summary>
    ''' The id {000001D0-...} is in both this list and IsItemOfKindF, so both predicates return True
    ''' for that item.
    ''' </summary>
    Private Function IsItemOfKindE() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{0000009E-0000-0000-0000-000000000000}"), New Guid("{000001C6-0000-0000-0000-000000000000}"),
                           New Guid("{000001C5-0000-0000-0000-000000000000}"), New Guid("{000001CA-0000-0000-0000-000000000000}"),
                           New Guid("{000001CC-0000-0000-0000-000000000000}"), New Guid("{000001D0-0000-0000-0000-000000000000}"),
                           New Guid("{000001C9-0000-0000-0000-000000000000}"), New Guid("{000001CB-0000-0000-0000-000000000000}"),
                           New Guid("{000028CC-0000-0000-0000-000000000000}"), New Guid("{000001B0-0000-0000-0000-000000000000}"),
                           New Guid("{000001AC-0000-0000-0000-000000000000}"), New Guid("{0000290E-0000-0000-0000-000000000000}"),
                           New Guid("{0000292E-0000-0000-0000-000000000000}"), New Guid("{000001DB-0000-0000-0000-000000000000}"),
                           New Guid("{000001A8-0000-0000-0000-000000000000}"), New Guid("{00000052-0000-0000-0000-000000000000}"),
                           New Guid("{00000033-0000-0000-0000-000000000000}"), New Guid("{0000002F-0000-0000-0000-000000000000}"),
                           New Guid("{000001A9-0000-0000-0000-000000000000}"), New Guid("{000001AF-0000-0000-0000-000000000000}"),
                           New Guid("{000001A7-0000-0000-0000-000000000000}"), New Guid("{000001D7-0000-0000-0000-000000000000}"),
                           New Guid("{0000290C-0000-0000-0000-000000000000}"), New Guid("{0000292C-0000-0000-0000-000000000000}"),
                           New Guid("{000001D6-0000-0000-0000-000000000000}"), New Guid("{0000019D-0000-0000-0000-000000000000}"),
                           New Guid("{000001DC-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    Private Function IsItemOfKindF() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{000001D0-0000-0000-0000-000000000000}"), New Guid("{000001DF-0000-0000-0000-000000000000}"),
                           New Guid("{0000292F-0000-0000-0000-000000000000}"), New Guid("{0000290F-0000-0000-0000-000000000000}"),
                           New Guid("{000001DE-0000-0000-0000-000000000000}"), New Guid("{000028CB-0000-0000-0000-000000000000}"),
                           New Guid("{0000290D-0000-0000-0000-000000000000}"), New Guid("{0000292D-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    ''' <summary>
    ''' True only for the three listed ids.
    ''' </summary>
    Private Function IsItemOfKindG() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{0000297C-0000-0000-0000-000000000000}"), New Guid("{00002949-0000-0000-0000-000000000000}"),
                           New Guid("{0000297B-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

    ''' <summary>
    ''' True only for the four listed ids.
    ''' </summary>
    Private Function IsItemOfKindH() As Boolean
        If State Is Nothing OrElse State.StateT Is Nothing OrElse State.StateT.CurrentItemT Is Nothing Then
            Return False
        End If
        Return New Guid() {New Guid("{00002956-0000-0000-0000-000000000000}"), New Guid("{000027B1-0000-0000-0000-000000000000}"),
                           New Guid("{0000298B-0000-0000-0000-000000000000}"), New Guid("{0000298C-0000-0000-0000-000000000000}")}.Contains(State.StateT.CurrentItemT.Id)
    End Function

End Class
End Namespace
