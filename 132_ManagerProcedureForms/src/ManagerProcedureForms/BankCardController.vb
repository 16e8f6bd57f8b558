' Drives the bank card list of a debtor's card form: it decides which card commands are enabled
' and carries them out against the shared CardState. Every command enters through DoCommand.
' DoCommand first asks EnabledCommand, then sets the busy cursor, dispatches to a handler and
' shows any exception in an error box. Handlers read the current card, the selected rows and the
' procedure ids from CardState and act through the data layer or a modal dialog. They finish by
' re-issuing the Refresh command so the form reloads its cards. Permission checks run only when
' Common.g_IsProPlus is set.
Imports GARTARO.Common
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.ActionLog.Controllers
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.Debtor.Seed.Interfaces
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Data.DebtorBankCardDS
Imports OBVEVO.Common.Alert
Imports OBVEVO.Domain.Logs
Imports OBVEVO.UIBase
Imports OBVEVO.Domain.DebtorFamily.Spouse
Imports OBVEVO.Reports
Imports OBVEVO.Data.TypeOfOperationsEtagDS
Imports AMA.DataAccess
Imports System.Data.SqlClient
Imports OBVEVO.Data.DBConnection

Namespace ManagerProcedureForms
    Public Class BankCardController
        Inherits AMABaseController

        ''' <summary>
        ''' Shared toolbar and popup actions. Their first arguments are the same command strings
        ''' that EnabledCommand and DoCommand switch on, so renaming one breaks the match.
        ''' </summary>
        Public Class CardCommands
            Public Shared DeleteCardAction As New Action("DeleteCard", "Удалить карту", "del.gif")
            Public Shared CardPropertiesAction As New Action("CardProperties", "Свойства карты", "edit.gif")
            Public Shared BlockCardAction As New Action("BlockCard", "Заблокировать карту", "block.gif")
            Public Shared DeleteCardsAction As New Action("DeleteCards", "Удалить карты", "del.gif")
            Public Shared BlockCardsAction As New Action("BlockCards", "Заблокировать карты", "block.gif")
            Public Shared ResizeAction As New Action("Resize", "")
        End Class

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub


        ''' <summary>
        ''' Casts the view to DebtorCardsForm, so a controller built over any other view type throws
        ''' InvalidCastException on first use.
        ''' </summary>
        Public ReadOnly Property ParentControl() As DebtorCardsForm
            Get
                Return CType(View, DebtorCardsForm)
            End Get

        End Property

        Public ReadOnly Property MyState() As CardState
            Get
                Return CType(View.State, CardState)
            End Get
        End Property

        ''' <summary>
        ''' Answers per command string. Strings not listed here, such as Refresh and NewCard, are
        ''' decided by the base controller.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal sCmd As String) As Boolean
            Select Case sCmd
                Case "CardProperties", "DClick", "BEnter"
                    ' VB's And binds tighter than Or, so this reads as (a current card and no
                    ' selection) or (exactly one selected row). With two rows selected it returns
                    ' False even when a current card exists.
                    Return (Not MyState.CurrentCard Is Nothing) And MyState.SelectedRows.Count = 0 Or MyState.SelectedRows.Count = 1

                Case "BDelete"
                    ' BDelete is enabled by either a current card or any selection, while
                    ' DeleteCard below needs both.
                    Return Not MyState.CurrentCard Is Nothing OrElse MyState.SelectedRows.Count > 0

                Case "DeleteCard"
                    Return Not MyState.CurrentCard Is Nothing AndAlso MyState.SelectedRows.Count > 0

                Case "BlockCard"
                    ' Blocking a single card needs exactly one selected row and a current card
                    ' that is not already blocked. Multi-row blocking goes through BlockCards.
                    Return Not MyState.CurrentCard Is Nothing AndAlso MyState.SelectedRows.Count = 1 AndAlso
                        MyState.CurrentCard.card_status <> CardStatus.Blocked

                Case "DeleteCards"
                    Return MyState.SelectedRows.Count > 1
                Case "BlockCards"
                    Return MyState.SelectedRows.Count > 1
                Case Else
                    Return MyBase.EnabledCommand(sCmd)
            End Select
        End Function

        Public Overrides Sub DoCommand(ByVal sCmd As String)

            ' Disabled commands are dropped silently, so handlers can rely on the EnabledCommand
            ' preconditions. The nested DoCommand("Refresh") calls from the handlers pass through
            ' this same check.
            If Not EnabledCommand(sCmd) Then Return

            ParentControl.Cursor = Cursors.WaitCursor

            Try

                Select Case sCmd

                    Case "BInsert", "NewCard"
                        CheckAndCreateCard()
                    Case "CardProperties", "DClick", "BEnter"
                        EditCurrentCard()
                    Case "DeleteCard", "DeleteCards", "BDelete"
                        DeleteSelectedCards()
                    Case "BlockCard", "BlockCards"
                        BlockSelectedCards()
                    Case "Resize", "ResizeCtrl"
                        BaseXceedListControl.SetXceedColumnWidth(ParentControl.CardGrid.Grid, 4)

                    Case "Refresh"
                        ParentControl.LoadCards()
                    Case "PrintTransferCertificate"
                        DoPrintTransferCertificate()

                    Case "RClick"
                        ' Shows the context menu built from PopupActions, with this controller
                        ' passed in.
                        Dim PopupHelper As New PopupMenuHelper(PopupActions, Me, (New IconList).GetType)
                        PopupHelper.ShowPopupMenu()

                    Case Else
                        MyBase.DoCommand(sCmd)
                End Select

            Catch ex As Exception
                ' Any handler exception ends here as an error box. The Finally still restores the
                ' default cursor when DoCommand returns.
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Instance array fed to the right-click menu. ResizeAction is not included, so it does not
        ''' appear there.
        ''' </summary>
        Public PopupActions() As Action = New Action() {CardCommands.CardPropertiesAction, CardCommands.DeleteCardAction, CardCommands.BlockCardAction, CardCommands.DeleteCardsAction, CardCommands.BlockCardsAction}
        Public Shared IsBusy As Boolean = False
        ''' <summary>
        ''' Opens the dialog for a new card (Guid.Empty id). When g_IsProPlus is set, it first
        ''' checks the CommonEmployer.Create operation for the procedure's project group. A denied
        ''' check shows the access-level message and opens nothing.
        ''' </summary>
        Public Sub CheckAndCreateCard()
            Dim allowed As Boolean = True
            Try
                If Common.g_IsProPlus Then
                    Dim pg As ProjectGroup
                    pg = ProjectGroupController.Instance.GetByManProcId(MyState.ManProcID, Nothing)
                    allowed =
                        PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, pg, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                    If Not allowed Then
                        MessageBox.Show(PermissionChecker.NotEnoughAccessLevel)
                        Return
                    End If
                End If

            Catch ex As Exception

            End Try

            If allowed Then
                OpenCardDialog(System.Guid.Empty, allowed)
            End If
        End Sub

        ''' <summary>
        ''' Opens the current card's dialog. The same Create permission is looked up, but here it
        ''' only sets the dialog's canCreate flag, so a denied user still gets the dialog.
        ''' </summary>
        Public Sub EditCurrentCard()
            Dim allowed As Boolean = True
            Try
                Dim pg As ProjectGroup
                pg = ProjectGroupController.Instance.GetByManProcId(MyState.ManProcID, Nothing)
                If (Common.g_IsProPlus) Then
                    allowed = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, pg, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                End If

            Catch ex As Exception

            End Try

            OpenCardDialog(MyState.CurrentCard.card_id, allowed)
        End Sub

        ''' <summary>
        ''' Shows DebtorCardForm modally, with Guid.Empty as the id meaning a new card. Example: OK
        ''' with _accountUpdated set marks the parent form's DialogResult OK and IsLoaded True.
        ''' Cancel changes neither, but the list is refreshed in every case.
        ''' </summary>
        Public Sub OpenCardDialog(ByVal id As Guid, ByVal canCreate As Boolean)
            ' Recorded in state before the dialog opens, so it reads Guid.Empty while a new card
            ' is being created.
            MyState.CurrentCardID = id
            Dim newCard As Boolean = id = Guid.Empty

            Dim cardForm As New DebtorCardForm(MyState.DebtorID, MyState.ManProcID, WorkspaceState.CurrentUser.Id, id, newCard, canCreate)
            If cardForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                If cardForm._accountUpdated Then
                    ParentControl.DialogResult = DialogResult.OK

                    ParentControl.IsLoaded = True
                End If
            End If

            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Deletes every selected row after one confirmation and logs each deletion with the row's
        ''' data right after deleting it. The list reloads once, after the loop. The prompt ending
        ''' follows the count: 1 row gives "карту", 3 give "карты".
        ''' </summary>
        Public Sub DeleteSelectedCards()
            Dim Count As Integer = MyState.SelectedRows.Count

            If Count > 0 Then
                If Alert.YesNo(Nothing, String.Format("Вы уверены, что хотите удалить карт{0}?", IIf(Count > 1, "ы", "у"))) Then

                    For Each card As DebtorBankCardRow In MyState.SelectedRows
                        DebtorBankCardBO.Delete(card.card_id)

                        GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveDebtorBankCardInfoInDB(MyState.ManProcID, WorkspaceState.CurrentUser.Id,
                                                                                                 ActionType.DeleteRecord, card,
                                                                                                 Nothing)

                    Next


                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Blocks selected cards after one confirmation. Only rows whose status is Active are
        ''' changed; other rows are skipped without notice, and no action-log entry is written here.
        ''' </summary>
        Public Sub BlockSelectedCards()
            Dim Count As Integer = MyState.SelectedRows.Count
            If Count > 0 Then
                If Alert.YesNo(Nothing, String.Format("Вы уверены, что хотите заблокировать карт{0}?",
                        IIf(Count > 1, "ы", "у"))) Then
                    For Each card As DebtorBankCardRow In MyState.SelectedRows
                        If card.card_status = CardStatus.Active Then
                            DebtorBankCardBO.UpdateBankCardState(card.card_id, CardStatus.Blocked)
                        End If
                    Next

                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the editor for this procedure's transfer certificate document. The template id
        ''' depends on whether the procedure type is PropertyRealization. The first action document
        ''' linking that template to ProcedureID then supplies the action id.
        ''' </summary>
        Protected Overridable Sub DoPrintTransferCertificate()

            Dim Template As Guid
            If DBCommon.GetProcedureType(MyState.ProcedureID, Nothing) = DBCommon.ManagerProcedureType.PropertyRealization Then
                Template = New Guid("{00002903-0000-0000-0000-000000000000}")
            Else
                Template = New Guid("{00002948-0000-0000-0000-000000000000}")
            End If

            ' This line is outside the Try. If no action document exists, indexing row 0 throws,
            ' and DoCommand shows its generic error box instead of the template message below.
            Dim action_id As Guid = ActionDocumentBO.GetByDocumentAndProcedure(MyState.ProcedureID, Template).ActionDocument(0).action_id

            Try
                ' Failing to find the group values row, or to open the editor, is reported as a
                ' missing document template.
                Dim brDoc As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetByDocumentIdAndActionID(Template, action_id).DocumentGroupValues(0)
                Dim editor As New ActionEditForm(MyState.ManProcID, brDoc.action_id, brDoc.document_id, CType(View, Form), True, Nothing, Nothing, "")
                editor.ShowDialog(CType(View, Form))
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex, Nothing)
            End Try

        End Sub

    End Class
End Namespace
