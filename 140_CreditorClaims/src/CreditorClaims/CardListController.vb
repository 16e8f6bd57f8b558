' Drives the debtor bank card list: it decides which commands are available from the current card
' and the selected rows, and then carries them out. DoCommand always asks EnabledCommand first,
' shows a wait cursor while it works, and turns any exception into an error box. The card actions
' open the card dialog or delete or block the selected rows, then issue Refresh through DoCommand.
' Refresh reloads the form's data. All state is read from the view's CardListState, so the view
' must be a DebtorCardsForm and its state a CardListState.
Imports System.Guid
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class CardListController
    Inherits AMABaseController
    ''' <summary>
    ''' Actions offered by the right-click popup menu. The constructor fills this list, and
    ''' ResizeAction is left out of it.
    ''' </summary>
    Public CommandActions As Action()

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        CommandActions = New Action() {CardCommands.CardPropertiesAction, CardCommands.DeleteCardAction, CardCommands.BlockCardAction, CardCommands.DeleteCardsAction, CardCommands.BlockCardsAction}
    End Sub

    Public ReadOnly Property ParentControl() As DebtorCardsForm
        Get
            Return CType(View, DebtorCardsForm)
        End Get
    End Property

    Public ReadOnly Property MyState() As CardListState
        Get
            Return CType(View.State, CardListState)
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            ' The properties command needs one target: either a current card with nothing
            ' selected, or exactly one selected row. For example, a current card with 0 rows gives
            ' True, 1 row gives True, and 3 rows gives False. And/Or evaluate both sides.
            Case "CardProperties", "DClick", "BEnter" : Return ((MyState.CurrentCard IsNot Nothing) And (MyState.SelectedRows.Count = 0)) Or (MyState.SelectedRows.Count = 1)
            Case "BDelete" : Return (MyState.CurrentCard IsNot Nothing) OrElse (MyState.SelectedRows.Count > 0)
            Case "DeleteCard" : Return (MyState.CurrentCard IsNot Nothing) AndAlso (MyState.SelectedRows.Count > 0)
            ' Blocking a single card needs exactly one selected row and a current card whose
            ' status is not Closed.
            Case "BlockCard" : Return (MyState.CurrentCard IsNot Nothing) AndAlso (MyState.SelectedRows.Count = 1) AndAlso Not (MyState.CurrentCard.card_status = CardStatus.Closed)
            ' The bulk variants are enabled only when two or more rows are selected.
            Case "DeleteCards", "BlockCards" : Return (MyState.SelectedRows.Count > 1)
            Case Else : Return MyBase.EnabledCommand(command)
        End Select
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        ' Commands that are not enabled are ignored without notice. This includes Refresh, which
        ' falls through to the base class check.
        If EnabledCommand(command) = True Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case "NewCard", "BInsert" : CreateNewCard()
                    Case "CardProperties", "DClick", "BEnter" : EditCurrentCard()
                    Case "DeleteCard", "DeleteCards", "BDelete" : DeleteSelectedCards()
                    Case "BlockCard", "BlockCards" : BlockSelectedCards()
                    Case "Resize", "ResizeCtrl" : BaseXceedListControl.SetXceedColumnWidth(ParentControl.CardGrid.Grid, 4)
                    Case "Refresh" : ParentControl.LoadCardData()
                    Case "PrintTransferCertificate" : DoPrintTransferCertificate()
                    ' Builds the popup menu from CommandActions, with this controller as the
                    ' handler.
                    Case "RClick" : Call New OBVEVO.UIBase.PopupMenuHelper(CommandActions, Me, New OBVEVO.UIBase.IconList().GetType()).ShowPopupMenu()
                    Case Else : MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Shared IsReady As Boolean = False


    Public Sub CreateNewCard()
        ' Only enterprise licenses check the permission for this process's project group, and a
        ' denial shows a message and returns. If the lookup or the check throws, the exception is
        ' swallowed and isAllowed stays True, so the dialog still opens.
        Dim isAllowed As Boolean = True
        Try
            If OBVEVO.Common.Common.g_IsEnterprise Then
                Dim licProjGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(MyState.ManProcID)
                isAllowed = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, licProjGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                If Not isAllowed Then
                    MessageBox.Show(GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
        End Try

        If isAllowed Then ShowCardDialog(Guid.Empty, isAllowed)
    End Sub

    Public Sub EditCurrentCard()
        Dim isAllowed As Boolean = True
        Try
            Dim licProjGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(MyState.ManProcID)
            'если это корпоративная лицензия, проверяем
            If OBVEVO.Common.Common.g_IsEnterprise Then
                isAllowed = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, licProjGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
            End If
        Catch ex As Exception
        End Try
        ' Unlike creation, a denied check does not stop editing. The result is passed to the
        ' dialog as its bankAdd flag.
        ShowCardDialog(MyState.CurrentCard.card_id, isAllowed)
    End Sub

    ''' <summary>
    ''' Passing Guid.Empty as cardId puts the dialog in add mode. bankAdd is passed through
    ''' unchanged.
    ''' </summary>
    Public Sub ShowCardDialog(ByVal cardId As Guid, ByVal bankAdd As Boolean)
        MyState.CurrentCardID = cardId
        Dim isAddBankCard = (cardId = Empty)

        Dim f = New DebtorCardForm(MyState.DebtorID, MyState.ManProcID, WorkspaceState.CurrentUser.Id, cardId, isAddBankCard, bankAdd)

        ' The parent form is marked OK and loaded only when the dialog returns OK and reports an
        ' account update. The list is refreshed either way.
        If f.ShowDialog() = DialogResult.OK AndAlso f._accountUpdated Then
            ParentControl.DialogResult = DialogResult.OK
            ParentControl.IsLoaded = True
        End If
        DoCommand("Refresh")
    End Sub


    Public Sub DeleteSelectedCards()
        Dim count As Int32 = MyState.SelectedRows.Count
        ' The confirmation text picks its word ending from the count: 1 row gives "карту", and 2
        ' or more give "карты".
        If (count > 0) AndAlso OBVEVO.Common.Alert.YesNo(Nothing, String.Format("Вы уверены, что хотите удалить карт{0}?", IIf(count > 1, "ы", "у"))) = True Then
            For Each dr As OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow In MyState.SelectedRows
                ' Each row is deleted and then logged as a DeleteRecord action with the row data.
                ' A single Refresh follows the loop.
                OBVEVO.Data.BO.DebtorBankCardBO.Delete(dr.card_id)
                GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveDebtorBankCardInfoInDB(MyState.ManProcID, WorkspaceState.CurrentUser.Id, OBVEVO.Domain.Logs.ActionType.DeleteRecord, dr, Nothing)
            Next
            DoCommand("Refresh")
        End If
    End Sub

    Public Sub BlockSelectedCards()
        Dim count As Int32 = MyState.SelectedRows.Count
        If (count > 0) AndAlso OBVEVO.Common.Alert.YesNo(Nothing, String.Format("Вы уверены, что хотите заблокировать карт{0}?", IIf(count > 1, "ы", "у"))) = True Then
            For Each dr As OBVEVO.Data.DebtorBankCardDS.DebtorBankCardRow In MyState.SelectedRows
                ' Only Open cards are switched to Closed. Rows in any other status are skipped
                ' without notice.
                If dr.card_status = OBVEVO.Data.BO.CardStatus.Open Then
                    OBVEVO.Data.BO.DebtorBankCardBO.UpdateBankCardState(dr.card_id,
                                                                         OBVEVO.Data.BO.CardStatus.Closed)
                End If
            Next
            DoCommand("Refresh")
        End If
    End Sub

    Protected Overridable Sub DoPrintTransferCertificate()
        Dim documentID As Guid
        ' Picks one of two fixed template document ids by procedure type, then takes the first
        ' action document linked to that procedure and template.
        If DBCommon.GetProcedureType(MyState.ProcedureID, Nothing) = DBCommon.ManagerProcedureType.PropertyRealization Then
            documentID = New Guid("{00002903-0000-0000-0000-000000000000}")
        Else
            documentID = New Guid("{00002948-0000-0000-0000-000000000000}")
        End If
        ' This lookup sits outside the Try, so a failure here reaches DoCommand's error box
        ' instead of the template-not-found message.
        Dim actionId As Guid = ActionDocumentBO.GetByDocumentAndProcedure(MyState.ProcedureID, documentID).ActionDocument(0).action_id

        Try
            Dim dr As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetByDocumentIdAndActionID(documentID, actionId).DocumentGroupValues(0)
            Dim f As New ActionDocumentForm(MyState.ManProcID, dr.action_id, dr.document_id, CType(View, Form), True, Nothing, Nothing, "")
            f.ShowDialog(CType(View, Form))
        Catch ex As Exception
            OBVEVO.Common.Alert.Error("Не найден шаблон документа", ex)
        End Try

    End Sub

End Class
End Namespace
