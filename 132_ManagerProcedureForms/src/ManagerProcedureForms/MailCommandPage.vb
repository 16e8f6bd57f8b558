' Drives the mail section's commands. It decides which command ids are enabled or checked from the
' shared AMAState, sends enabled ones to the insert, open, delete or help handlers, and supplies
' the toolbar and popup action lists built from the shared MailActions instances. The same string
' ids tie these parts together, so an id must match in EnabledCommand, DoCommand and MailActions
' alike. One page is kept in a shared field that every constructor call and every Create call
' overwrites, so MailControllerInstance returns the page built last. Ids not handled here fall
' through to GridViewBase.
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms

    Public Class MailCommandPage
        Inherits GridViewBase

        ''' <summary>
        ''' Holds the most recently constructed page; it is shared by all instances and exposed
        ''' through MailControllerInstance.
        ''' </summary>
        Private Shared ManagerInstance As MailCommandPage

        Public Sub New(ByVal State As IView)
            MyBase.New(State)

            ' Because the constructor registers itself, even pages made outside Create replace the
            ' shared instance.
            ManagerInstance = Me
        End Sub

        ''' <summary>
        ''' Overridable, so a subclass can replace the add button that opens ToolbarActions; a new
        ''' ActionToolbar is built on each read.
        ''' </summary>
        Protected Overridable ReadOnly Property FirstAction As Action
            Get
                Return New ActionToolbar("NewMail", "Создать запись реестра", "TAddButton.png") With {
                                            .IsAdd = True,
                                            .IsVisibleText = True
                                        }
            End Get
        End Property

        Public Shared Property MailControllerInstance As MailCommandPage
            Get
                Return ManagerInstance
            End Get
            Set
                ManagerInstance = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor already stores the new page, so this assignment stores the same object a
        ''' second time.
        ''' </summary>
        Public Shared Sub Create(ByVal State As IView)
            ManagerInstance = New MailCommandPage(State)
        End Sub

        ''' <summary>
        ''' Starts from whether a procedure is selected and narrows the answer per id; for example,
        ''' NewMail with a procedure selected but CurrentSection equal to MailRegistrySection gives
        ''' False. Any unlisted id is answered by the base class alone, without the procedure check.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal actionID As String) As Boolean
            Dim retVal = AMAState.IsProcedureSelected
            Select Case actionID
                Case "NewMail"
                    retVal = retVal AndAlso AMAState.CurrentSection <> "MailRegistrySection"
                Case "ShowMailProps"
                    retVal = retVal AndAlso AMAState.IsSingle
                Case "DeleteMail"
                    retVal = retVal AndAlso AMAState.IsHasSelection
                Case "Print"
                    retVal = retVal AndAlso AMAState.IsHasSelection
                ' No extra condition here, so these ids keep retVal as the plain
                ' procedure-selected flag.
                Case "FilterMail", "GridSettingsMenu", "Filters"
                Case Else
                    Return MyBase.EnabledCommand(actionID)
            End Select
            Return retVal
        End Function

        ''' <summary>
        ''' Gives the checked state of the six section actions; only the one whose id equals
        ''' AMAState.MailOutSectionKey reports True, so they act as a single choice.
        ''' </summary>
        Public Overrides Function CheckedCommand(ByVal sender As String) As Boolean
            Select Case sender
                Case "MailInSection"
                    Return AMAState.MailOutSectionKey = "MailInSection"
                Case "MailOutSection"
                    Return AMAState.MailOutSectionKey = "MailOutSection"
                Case "MailRegistrySection"
                    Return AMAState.MailOutSectionKey = "MailRegistrySection"
                Case "MailAgreementSection"
                    Return AMAState.MailOutSectionKey = "MailAgreementSection"
                Case "MailOrderSection"
                    Return AMAState.MailOutSectionKey = "MailOrderSection"
                Case "MailOtherSection"
                    Return AMAState.MailOutSectionKey = "MailOtherSection"

                Case Else
                    Return MyBase.CheckedCommand(sender)
            End Select
        End Function

        ''' <summary>
        ''' Runs only if EnabledCommand allows the id, so aliases such as BInsert, DClick or BDelete
        ''' are gated by the base class's answer. The wait cursor is restored in Finally on success
        ''' and failure alike, and any exception is shown in an error box instead of being passed to
        ''' the caller.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandName As String)
            If EnabledCommand(commandName) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    Select Case commandName
                        Case "ServiceInstruction"
                            ' Opens the help address from InstructionUrlHelper with the shell's
                            ' default handler.
                            System.Diagnostics.Process.Start(Global.Interop.Instruction.InstructionUrlHelper.GetUrl(Global.Interop.Instruction.InstructionUrlIds.Pressing_a_document))
                        Case "NewMail", "BInsert"
                            MailProps()
                        Case "ToBankOut", "SInsert"
                            EVRONOProps()
                        Case "ShowMailProps", "DClick", "BEnter"
                            OpenMailProps()
                        Case "DeleteMail", "BDelete"
                            DoDeleteMail()
                        Case Else
                            MyBase.DoCommand(commandName)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty array, so this page adds no panel actions.
        ''' </summary>
        Public Shared ReadOnly Property PanelActions As ActionNode()
            Get
                Return New ActionNode() {}
            End Get
        End Property

        ''' <summary>
        ''' The arrays are rebuilt on each read, but DeleteAction and the popup actions are the
        ''' shared MailActions objects, so a change to their properties shows everywhere they are
        ''' used.
        ''' </summary>
        Public Overrides ReadOnly Property ToolbarActions As Action()
            Get
                Return New Action() {FirstAction, MailActions.DeleteAction}
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions As Action()
            Get
                Return New Action() {MailActions.ShowPropsAction, MailActions.DeleteAction}
            End Get
        End Property

        ''' <summary>
        ''' After an insert, selects and scrolls to the last grid row, unless the current section is
        ''' PersonalItemList. Nothing happens when there are zero rows or the last row is hidden;
        ''' otherwise the selection is cleared first so only that row stays selected.
        ''' </summary>
        Private Sub Do_REjecting()
            If AMAState.CurrentSection <> "PersonalItemList" Then
                Dim grid = AMAState.GridContentView.ContentViewGrid.Grid
                Dim row_count As Integer
                row_count = grid.DataRows.Count
                If row_count > 0 AndAlso grid.DataRows(row_count - 1).Visible Then
                    grid.CurrentRow = grid.DataRows(row_count - 1)
                    grid.SelectedRows.Clear()
                    grid.SelectedRows.Add(grid.CurrentRow)
                    grid.CurrentRow.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Empty in this class, so MailProps and OpenMailProps do no editing here; the selection
        ''' step in MailProps still runs.
        ''' </summary>
        Protected Overridable Sub DoMailProps(ByVal IsInsert As Boolean)
        End Sub

        Private Sub MailProps()
            DoMailProps(True)
            Do_REjecting()
        End Sub

        Private Sub OpenMailProps()
            DoMailProps(False)
        End Sub

        ''' <summary>
        ''' Also empty here, so EVRONOProps only runs Do_REjecting.
        ''' </summary>
        Protected Overridable Sub DoEVRONOProps(ByVal IsInsert As Boolean)
        End Sub

        Private Sub EVRONOProps()
            DoEVRONOProps(True)
            Do_REjecting()
        End Sub

        ''' <summary>
        ''' Empty here; DeleteMail and BDelete reach it only after EnabledCommand passes.
        ''' </summary>
        Protected Overridable Sub DoDeleteMail()
        End Sub

        ''' <summary>
        ''' Reports whether a properties form for the given direction is open by scanning
        ''' Application.OpenForms for the form's type; any direction other than the two listed
        ''' returns False.
        ''' </summary>
        Public Shared Function HasOpenSectionForm(ByVal direction As MailDirection) As Boolean
            Dim retVal = False
            Dim forms = Application.OpenForms()
            Select Case direction
                Case MailDirection.Outcoming
                    retVal = forms.OfType(Of MailOutProps.MailOutPropsForm).Any
                Case MailDirection.Incoming
                    retVal = forms.OfType(Of MailRegistryForms.MailInPropsForm).Any
            End Select
            Return retVal
        End Function

        ''' <summary>
        ''' Shared action instances, one per command id. The ids are the strings matched in
        ''' EnabledCommand, CheckedCommand and DoCommand, and the section actions are of the Checked
        ''' type, whose state comes from CheckedCommand.
        ''' </summary>
        Public Class MailActions

            Public Shared ShowPropsAction As Action = New Action("ShowMailProps", "Свойства", "TOpenInfo.png")
            Public Shared DeleteAction As Action = New ActionToolbar("DeleteMail", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared CopyAction As Action = New ActionToolbar("CopyMail", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
            Public Shared MailRegistryAction As Action = New ActionToolbar("CreateMailRegistry", "Реестр писем", "TMailRegistryIcon.png") With {.IsVisibleText = True}
            Public Shared ReturnAction As Action = New Action("IsReturn", "Пометить как возврат", String.Empty)
            Public Shared PrintInventoryAction As Action = New Action("PrintInventory", "Печать описи вложений ф.107", String.Empty)
            Public Shared AddCommentAction As Action = New Action("AddComment", "Добавить комментарий", String.Empty)
            Public Shared ResponseAction As Action = New ActionToolbar("ResponseToMailOut", "Зарегистрировать ответ", String.Empty) With {.IsVisibleText = True}
            Public Shared PacketRequestAction As Action = New ActionToolbar("ToPacketRequest", "Пакет запросов", String.Empty) With {.IsVisibleText = True}
            Public Shared ToBankOutAction As Action = New ActionToolbar("ToBankOut", "Запрос в банк", String.Empty) With {.IsVisibleText = True}
            Public Shared GenerateFileAction As Action = New ActionToolbar("GenereateFile", "Сгенерировать пакет писем", "TMailRegistryIcon.png") With {.IsVisibleText = True}
            Public Shared ExportExcelAction As Action = New ActionToolbar("ExportExcel", "Экспорт в MS Excel", String.Empty) With {.IsVisibleText = True}
            Public Shared ClearMarkAction As Action = New Action("ClearMark", "Снять метку", String.Empty)
            Public Shared MailInSectionAction As Action = New Action("MailInSection", "Входящие", "income.gif", ActionTypes.Checked)
            Public Shared MailOutSectionAction As Action = New Action("MailOutSection", "Исходящие", "outcome.gif", ActionTypes.Checked)
            Public Shared MailRegistrySectionAction As Action = New Action("MailRegistrySection", "Почтовые реестры", "outcome+.gif", ActionTypes.Checked)
            Public Shared MailAgreementSectionAction As Action = New Action("MailAgreementSection", "Договоры", "docs.gif", ActionTypes.Checked)
            Public Shared MailOrderSectionAction As Action = New Action("MailOrderSection", "Приказы", "order.gif", ActionTypes.Checked)
            Public Shared MailOtherSectionAction As Action = New Action("MailOtherSection", "Прочие", "other.gif", ActionTypes.Checked)
            Public Shared NewMailAction As Action = New Action("NewMail", "Отправить почтой", String.Empty)

        End Class

        ''' <summary>
        ''' Chooses which properties form type HasOpenSectionForm looks for.
        ''' </summary>
        Public Enum MailDirection
            Outcoming = 0
            Incoming = 1
        End Enum

    End Class

End Namespace
