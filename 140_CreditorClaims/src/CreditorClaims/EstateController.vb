' Drives the item list grid for a procedure: it decides which toolbar and menu commands are
' enabled, sends each command string to a handler, and refreshes the grid after changes. Handlers
' read the current row and the selection from AMAState, check the employee's access right in
' enterprise mode, open modal dialogs, save through the BO classes and then issue
' DoCommand("Refresh"). Rows in the system debtors' debt group take a separate path with their own
' register and properties forms, and they are never split, cloned or moved to another group.
' Deletion first gathers the linked account transactions into a shared list, then lets the user
' choose whether those go too. Shared helpers open the item, debt and group editors for callers
' outside this controller, and ActionDefinitions lists the command ids the UI binds to.
Imports System.Text
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace CreditorClaims
    ''' <summary>
    ''' Every constructor call overwrites the shared instance, so the shared property points to the
    ''' last controller built unless some code assigns it directly.
    ''' </summary>
    Public Class EstateController
        Inherits GridViewBase

        ''' <summary>
        ''' Holds the ids of account transactions linked to the selected rows; GetDeleteMessage
        ''' fills it. It is Nothing until the first DeleteSelectedItems call, which replaces it with
        ''' a new empty list each time, so ids from an earlier delete never carry over.
        ''' </summary>
        Private mlistRowDocArchive As List(Of Guid) = Nothing

        ''' <summary>
        ''' Every logging call in this class records a failed access check.
        ''' </summary>
        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(EstateController))

        Private Shared _massaAllControllerInstance As EstateController = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            _massaAllControllerInstance = Me
        End Sub

        ''' <summary>
        ''' Gives code outside this class the shared controller; setting it replaces the instance
        ''' that the constructor and Initialize store.
        ''' </summary>
        Public Shared Property MassaAllControllerInstance() As EstateController
            Get
                Return _massaAllControllerInstance
            End Get
            Set(ByVal Value As EstateController)
                _massaAllControllerInstance = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor already stores the new controller, so this assignment stores the same
        ''' object a second time.
        ''' </summary>
        Public Shared Sub Initialize(ByVal view As IView)
            _massaAllControllerInstance = New EstateController(view)
        End Sub

        ''' <summary>
        ''' Casts the content view's state; if the view holds another state type this throws
        ''' InvalidCastException. NewSplitObject reads its item dataset through this property.
        ''' </summary>
        Private ReadOnly Property MassaAllViewState() As ItemListPresenter
            Get
                Return CType(AMAState.ContentView.State, ItemListPresenter)
            End Get
        End Property

        ''' <summary>
        ''' Each command listed here first needs a selected procedure. In single mode (IsSingle) the
        ''' result depends on the current row, and otherwise on whether any rows are selected.
        ''' Commands not listed, including DClick and BEnter, take their state from the base class
        ''' alone, with no procedure check.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
            Dim flg As Boolean = AMAState.IsProcedureSelected
            Select Case command
                Case "ShowItemProps"
                    flg = flg AndAlso AMAState.IsSingle
                Case "ShowGroupProps"
                    flg = flg AndAlso AMAState.IsSingle AndAlso IsCurrentGroupCustom
                Case "DeleteCustomGroup"
                    flg = flg AndAlso AMAState.IsSingle AndAlso IsCurrentGroupCustom
                Case "SplitMassa"
                    ' IsDeptorDept reads CurrentRow without a null check. AndAlso makes it run
                    ' only after IsCurrentItem has returned True, so keep it after that term.
                    flg = flg AndAlso IsCurrentItem AndAlso AMAState.IsSingle AndAlso Not IsDeptorDept
                Case "ChangeGroup"
                    flg = flg AndAlso IsCurrentItem
                Case "DeleteMenu"
                    flg = flg AndAlso IsCurrentGroupCustom
                Case "CloneItem"
                    flg = flg AndAlso IsCurrentItem AndAlso AMAState.IsSingle AndAlso Not IsDeptorDept
                Case "DeleteCustomItem", "BDelete", "DeleteItemByList"
                    If AMAState.IsSingle Then
                        flg = flg AndAlso IsCurrentItem
                    Else
                        flg = flg AndAlso AMAState.IsHasSelection
                    End If
                ' Unlike the other delete commands, this one is refused whenever the current row's
                ' group is custom, in both modes.
                Case "DeleteItem"
                    If AMAState.IsSingle Then
                        flg = flg AndAlso IsCurrentItem AndAlso Not IsCurrentGroupCustom
                    Else
                        flg = flg AndAlso AMAState.IsHasSelection AndAlso Not IsCurrentGroupCustom
                    End If
                Case "Print"
                    If AMAState.IsSingle Then
                        flg = flg AndAlso IsCurrentItem
                    Else
                        flg = flg AndAlso AMAState.IsHasSelection
                    End If
                Case Else
                    Return MyBase.EnabledCommand(command)
            End Select
            Return flg
        End Function

        Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
            Return MyBase.CheckedCommand(command)
        End Function

        ''' <summary>
        ''' A command runs only if EnabledCommand allows it, and a disabled Print is the only case
        ''' that tells the user why. Any exception from a handler is shown in an error box and not
        ''' rethrown.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If EnabledCommand(command) Then
                ' Nested calls, such as the Refresh that most handlers issue at the end, run this
                ' same Finally, so the cursor returns to Default as soon as the nested call ends.
                GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Try
                    Select Case command
                        Case "ServiceInstruction"
                            ' Process.Start receives the URL, which opens it with the system's
                            ' default handler.
                            Dim url = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.МассаВсе)
                            Process.Start(url)
                        Case "NewItems", "BInsert"
                            AddItemInGroup()
                        Case "NewGroup"
                            DoNewGroup()
                        Case "NewObject"
                            AddObject()
                        Case "NewDebt"
                            AddDebt()
                        Case "SummaryTable"
                            ShowSummaryTable()
                        Case "ShowDebtorDebtSummary"
                            ExportDebtorDebtSummary()
                        Case "DeleteCustomItem", "DeleteItem", "DeleteItemByList", "BDelete"
                            DeleteSelectedItems()
                        Case "DeleteCustomGroup"
                            DeleteGroup()
                        ' Double click and Enter take the same path as the properties command, but
                        ' their enabled state comes from the base class.
                        Case "ShowItemProps", "DClick", "BEnter"
                            OpenItemProps()
                        Case "ShowGroupProps"
                            ShowGroupProps()
                        Case "SplitMassa"
                            NewSplitObject()
                        Case "ChangeGroup"
                            NewChangeGroup()
                        Case "Print"
                            DoPrint()
                        Case "Exposure"
                            ShowExposure()
                        Case "CloneItem"
                            CloneItem()
                        Case Else
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                End Try
            Else
                If command = "Print" Then
                    Alert.Warning(Nothing, "Выберите объекты для печати")
                End If
            End If
        End Sub

        ''' <summary>
        ''' A row whose item_id is Guid.Empty counts as no item. The selection loops in
        ''' NewChangeGroup and DeleteSelectedItems skip such rows by the same test.
        ''' </summary>
        Private ReadOnly Property IsCurrentItem() As Boolean
            Get
                Dim row As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)
                If row Is Nothing Then Return False
                Return row.item_id <> System.Guid.Empty
            End Get
        End Property

        ''' <summary>
        ''' True when the current row's group_id equals the Guid that DBCommon returns for the
        ''' system debtors' debt group.
        ''' </summary>
        Private ReadOnly Property IsDeptorDept() As Boolean
            Get
                Dim row As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)
                Return (row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt))
            End Get
        End Property

        ''' <summary>
        ''' A null g_iscustom column counts as not custom, and so does having no current row.
        ''' </summary>
        Private ReadOnly Property IsCurrentGroupCustom() As Boolean
            Get
                If AMAState.CurrentRow Is Nothing Then
                    Return False
                End If
                Dim row As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)
                Return Not row.Isg_iscustomNull AndAlso row.g_iscustom
            End Get
        End Property

        ''' <summary>
        ''' Splits part of the current item's quantity off into a new row. In enterprise mode it
        ''' needs the Create right. If the access check itself throws, the error is logged and shown
        ''' and the split is abandoned.
        ''' </summary>
        Private Sub NewSplitObject()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            Dim cmr As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)

            Dim ds As ItemListDS = MassaAllViewState.DS_MassaItems
            Dim row As ItemListDS.ItemListRow
            ' Looks the row up again in the presenter's dataset by item, procedure and group, so
            ' the edits land in ds, the dataset saved below. If no row is found, the next line
            ' throws and DoCommand reports the error.
            row = ds.ItemList.FindByitem_idmanproc_idgroup_id(cmr.item_id, AMAState.ManProcId, cmr.group_id)
            If row.item_sold Then
                Alert.Warning(AMAState.MainForm, "Объект продан, поэтому он не может быть разделен.")
                Return
            End If

            If row.IsquantityNull Then
                Alert.Warning(AMAState.MainForm, "Объект не может быть разделен - поле Количество не заполнено.")
                Return
            End If

            ' The prompt starts with the whole quantity filled in and repeats until it gets a
            ' number strictly between 0.0001 and that quantity; an empty answer or Nothing cancels
            ' with no change. Example: with quantity 10, the answer 3 leaves 7 on the original row
            ' and puts 3 on the new one, while the answers 10 or 0 are rejected. IsNumeric and
            ' CDbl parse in the current culture.
            Dim amaQuantity As Double = row.quantity
            Dim amaSplitedQuantity As Double
            Dim param As New FormPromptParam
            Do
                Dim answer As String = FormPromptParam.Show(AMAState.MainForm, "Укажите выделяемое количество", CStr(amaQuantity), False)
                If answer Is Nothing OrElse answer = String.Empty Then Exit Sub
                If IsNumeric(answer) AndAlso CDbl(answer) > 0.0001 AndAlso CDbl(answer) < amaQuantity Then
                    amaSplitedQuantity = CDbl(answer)
                    Exit Do
                Else
                    Alert.Warning(AMAState.MainForm, "Введите число большее 0,0001 и меньшее " & amaQuantity)
                End If
            Loop
            row.quantity = amaQuantity - amaSplitedQuantity
            ' The copy takes every column from the original through ItemArray. It then gets a new
            ' Guid so it does not share the original's item_id, and at_dm_for_bidding is cleared
            ' so only the original keeps that flag.
            Dim newRow = BO.ItemListBO.NewItemListRow(ds)
            newRow.ItemArray = row.ItemArray
            newRow.item_id = System.Guid.NewGuid
            newRow.quantity = amaSplitedQuantity
            newRow.at_dm_for_bidding = False
            ds.ItemList.AddItemListRow(newRow)
            BO.ItemListBO.Update(ds)
            BO.ItemListBO.Create(ds)
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Moves the selected items to another group and needs the Update right in enterprise mode.
        ''' Debtors' debt rows are never moved: the first loop only notes whether the selection
        ''' holds such rows and whether it holds any other item rows.
        ''' </summary>
        Private Sub NewChangeGroup()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Update) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            Dim isDeptorDept As Boolean = False
            Dim isNotDeptorDept As Boolean = False
            ' Both flags ignore rows with an empty item_id.
            For Each row As ItemListDS.ItemListRow In AMAState.SelectedRows
                If row.item_id <> System.Guid.Empty Then
                    isDeptorDept = isDeptorDept OrElse (row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt))
                    isNotDeptorDept = isNotDeptorDept OrElse (row.group_id <> DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt))
                End If
            Next

            ' The confirmation comes before a group is chosen. It also appears when only debtors'
            ' debt rows are selected, and in that case the notice below is the last step.
            If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите изменить группу КМ?") = False Then Exit Sub

            If isDeptorDept Then
                Dim msg As String = "Были выделены объекты дебиторской задолженности, изменить группу у этих объектов невозможно. У остальных объектов группу можно изменить."
                Alert.Info(AMAState.MainForm, msg)
            End If

            If isNotDeptorDept Then
                ' The group and asset tag chosen in the dialog apply to every movable selected
                ' row. The change is made on a list freshly loaded for the procedure, not on the
                ' grid rows, and is saved by one Update.
                Dim groupDialog As New AssetGroupDialog(AMAState.ManProcId)
                If groupDialog.ShowDialog <> DialogResult.Cancel Then
                    Dim group_id As Guid = groupDialog.SelectGroupId
                    Dim assestTag As DBCommon.AssetsTag = groupDialog.AssestTag
                    Dim ds = BO.ItemListBO.GetList(AMAState.ManProcId)
                    ' Uses the same two tests as the first loop, so rows with an empty item_id and
                    ' debtors' debt rows are left as they are.
                    For Each row As ItemListDS.ItemListRow In AMAState.SelectedRows
                        If row.item_id <> System.Guid.Empty And Not (row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt)) Then
                            Global.OBVEVO.Data.BO.ItemListBO.ChangeGroup(ds, row.item_id, group_id, assestTag)
                        End If
                    Next
                    BO.ItemListBO.Update(ds)
                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Prints the selected rows. In single mode EnabledCommand requires a current item, and
        ''' otherwise any selection.
        ''' </summary>
        Protected Overrides Sub DoPrint()
            OBVEVO.Reports.BO.ReportBO.PrintMassList(AMAState.SelectedRows)
        End Sub

        ''' <summary>
        ''' Overridable. ShowGroupEditor ignores the current row passed here, because create is
        ''' True.
        ''' </summary>
        Protected Overridable Sub DoNewGroup()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            If ShowGroupEditor(AMAState.ManProcId, CType(AMAState.MainForm, Form), True, AMAState.CurrentRow) Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Opens the new item dialog preset to the current row's group, or to no group when nothing
        ''' is current. An empty item id with create True is what lets ShowItemDialog open the
        ''' editor instead of returning False.
        ''' </summary>
        Protected Sub AddItemInGroup()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try
            Dim currentItem As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)

            If currentItem Is Nothing Then
                EditItem(True, Guid.Empty, Guid.Empty)
            Else
                EditItem(True, Guid.Empty, currentItem.group_id)
            End If
        End Sub

        ''' <summary>
        ''' Unlike AddItemInGroup, the new item always starts with no group.
        ''' </summary>
        Protected Sub AddObject()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            EditItem(True, Guid.Empty, Guid.Empty)
        End Sub

        ''' <summary>
        ''' Opens the debtors' debt register and refreshes the grid whatever the register returns.
        ''' </summary>
        Protected Sub AddDebt()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            ShowDebtorDebtRegister(CType(AMAState.MainForm, Form), AMAState.ManProcId)
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' A row whose name equals the add-object label (Добавить объект) is taken as a request to
        ''' create a new item, not to open an existing one. With no current row, reading the name
        ''' throws and DoCommand shows the error.
        ''' </summary>
        Protected Sub OpenItemProps()
            Dim create As Boolean = AMAState.CurrentRow("name").ToString = "Добавить объект"

            EditCurrentItem(create)
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Needs the Update right. ShowGroupEditor returns False without showing a form when the
        ''' current row's group is not custom.
        ''' </summary>
        Protected Sub ShowGroupProps()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Update) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            EditRow(AMAState.CurrentRow)
        End Sub

        ''' <summary>
        ''' Edits the group of any given row and refreshes the grid only when the editor has saved.
        ''' </summary>
        Public Sub EditRow(ByVal selectedRow As System.Data.DataRow)
            If ShowGroupEditor(AMAState.ManProcId, CType(AMAState.MainForm, Form), False, selectedRow) Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Debtors' debt rows open the register when creating and their own properties form
        ''' otherwise; every other row goes to the item dialog. There must be a current row, because
        ''' its group_id is read at once.
        ''' </summary>
        Protected Sub EditCurrentItem(ByVal create As Boolean)
            Dim row As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)

            If row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt) Then
                If create Then
                    ShowDebtorDebtRegister(CType(AMAState.MainForm, Form), AMAState.ManProcId)
                Else
                    Dim mp = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0)
                    Dim procedureId = AMAState.ProcedureID
                    ShowDebtorDebtProps(row.item_id, AMAState.ManProcId, procedureId, CType(AMAState.MainForm, Form))
                End If
            Else
                EditItem(create, row.item_id, row.group_id)
            End If
        End Sub

        ''' <summary>
        ''' The grid refreshes only when the dialog reports a save, so cancelling leaves it as it
        ''' was.
        ''' </summary>
        Protected Sub EditItem(ByVal create As Boolean, ByVal item_id As Guid, ByVal group_id As Guid)
            If ShowItemDialog(create, item_id, group_id, AMAState.ManProcId, CType(AMAState.MainForm, Form)) Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' The grid refreshes after the modal summary closes, whatever its result, and the action
        ''' is then reported to analytics.
        ''' </summary>
        Protected Sub ShowSummaryTable()
            Dim f As New MassaSummaryForm(AMAState.ManProcId)
            f.ShowDialog(AMAState.MainForm)
            DoCommand("Refresh")
            OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Конкурсная масса", "Сводная таблица КМ", "Сводная таблица КМ")
        End Sub

        ''' <summary>
        ''' Builds an HTML summary of the procedure's debtors' debts and exports it under the name
        ''' from GetSummaryTableFilename. The debtor comes from the deptor_id of the procedure's
        ''' first ManagerProcedure row; an empty result at either (0) index throws, and DoCommand
        ''' reports it. After the export, usage is reported to analytics and to the datamart
        ''' statistics.
        ''' </summary>
        Protected Sub ExportDebtorDebtSummary()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            Dim dsDeptorsDebt As DeptorsDebtDS = GetDebtorsDebt()
            Dim dsDeptor As DeptorDS.DeptorRow = BO.DeptorBO.GetById(BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId).ManagerProcedure(0).deptor_id).Deptor(0)

            UiCommandHelper.ExportHtmlReportToPath(Global.GARTARO.Data.CS.DebitorDebt.Reports.DebtorDebtSummaryTableHtml.DocumentStyles, Global.GARTARO.Data.CS.DebitorDebt.Reports.DebtorDebtSummaryTableHtml.PrepareTable(dsDeptor, dsDeptorsDebt), GetSummaryTableFilename(dsDeptor))
            OBVEVO.Analytics.GoogleAnalytics.Instance.SendAction("Конкурсная масса", "Сводный анализ дебиторской задолженности", "Сводный анализ дебиторской задолженности")
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMConsolidatedAnalysisReceiveables, Nothing)
        End Sub

        ''' <summary>
        ''' Reloads the licence data first so that MaxSupportDate is current. When support has
        ''' expired, the activation form is shown and nothing is sent. Otherwise a statistic entry
        ''' is recorded and the current state is handed to DatamartExposureService.
        ''' </summary>
        Public Sub ShowExposure()
            WorkspaceState.InitializeLicense()
            If WorkspaceState.MaxSupportDate < Date.Now Then
                Dim f = New SupportActivationForm
                f.StartPosition = FormStartPosition.CenterParent
                f.ShowDialog(AMAState.MainForm)
                Return
            End If
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(CType(133, Interop.Datamart.DMStatisticSections), Nothing)
            Dim controller As DatamartExposureService = New DatamartExposureService()
            controller.SendItemsToDatamart(Me.AMAState)
        End Sub

        ''' <summary>
        ''' Builds the delete confirmation text. As a side effect it appends to mlistRowDocArchive
        ''' the id of every account transaction linked to a selected row, so that list must already
        ''' exist. If any transaction is found, the text is dropped and String.Empty is returned;
        ''' DeleteSelectedItems reads that as the signal to show its three-way dialog.
        ''' </summary>
        Private Function GetDeleteMessage() As String
            Dim countWithLink As Integer = 0
            Dim debtorsDebtRow As ItemListDS.ItemListRow = Nothing
            For Each row As ItemListDS.ItemListRow In AMAState.SelectedRows
                ' debtorsDebtRow keeps the first flagged row, whatever its group, and is used only
                ' when exactly one row is flagged. Example: of rows A, B and C only B has
                ' at_dm_for_bidding and none has transactions, so countWithLink is 1 and the
                ' message names B.
                If row.at_dm_for_bidding Then
                    countWithLink += 1
                    If debtorsDebtRow Is Nothing Then
                        debtorsDebtRow = row
                    End If
                End If
                Dim accountData As OBVEVO.Data.AccountDS
                ' Debtors' debt rows look up their transactions by debt id, and other rows by item
                ' id.
                If row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt) Then
                    accountData = BO.AccountTransactionBO.GetRecordForDebtoDebtId(row.item_id)
                Else
                    accountData = BO.AccountTransactionBO.GetRecordForItemId(row.item_id)
                End If

                ' Each transaction row adds one id. Two items with two linked transactions each
                ' leave four ids, while a single item with one transaction leaves one, the case
                ' that DeleteSelectedItems words as a single income.
                For Each rowAccountTransaction As OBVEVO.Data.AccountDS.AccountTransactionRow In accountData.AccountTransaction
                    mlistRowDocArchive.Add(rowAccountTransaction.transaction_id)
                Next
            Next

            Dim strQuestion As String = "Вы уверены, что хотите удалить запись?"
            If countWithLink > 0 Then
                If (countWithLink = 1) Then
                    strQuestion = GetSingleDeleteMessage(debtorsDebtRow)
                Else
                    strQuestion = GetMultipleDeleteMessage()
                End If
            End If

            If Not (mlistRowDocArchive Is Nothing) AndAlso mlistRowDocArchive.Count > 0 Then
                Return String.Empty
            End If

            Return strQuestion
        End Function

        ''' <summary>
        ''' An empty name is replaced by the "untitled" text, so the quoted name is never blank.
        ''' </summary>
        Private Function GetSingleDeleteMessage(ByVal row As ItemListDS.ItemListRow) As String
            Dim obj As String = row.name
            If String.IsNullOrEmpty(obj) Then
                obj = "без названия"
            End If
            Dim strQuestion As New StringBuilder()
            strQuestion.AppendFormat("Объект конкурсной массы ""{0}"" будет удален из LORDATEC.", obj)
            strQuestion.AppendLine()
            strQuestion.AppendLine()
            strQuestion.AppendLine("Объект конкурсной массы будет удален с Витрины данных, после проведения обмена данных.")
            strQuestion.AppendLine()
            strQuestion.Append("Вы уверены что хотите удалить запись?")
            Return strQuestion.ToString()
        End Function

        ''' <summary>
        ''' Same layout as the single message, but plural and naming no object.
        ''' </summary>
        Private Function GetMultipleDeleteMessage() As String
            Dim strQuestion As New StringBuilder()
            strQuestion.AppendLine("Объекты конкурсной массы будут удалены из LORDATEC.")
            strQuestion.AppendLine()
            strQuestion.AppendLine("Объекты конкурсной массы будут удалены с Витрины данных, после проведения обмена данных.")
            strQuestion.AppendLine()
            strQuestion.Append("Вы уверены что хотите удалить запись?")

            Return strQuestion.ToString()
        End Function

        ''' <summary>
        ''' Builds a unique export file name. For a physical-person debtor the name is put in the
        ''' dative case, and the short date and Date.Now.Ticks are appended. Spaces become
        ''' underscores, one pass of Replace turns each double underscore into a single one, and
        ''' characters invalid in file names become underscores. Example: a debtor with no name
        ''' gives перед__от before the pass and перед_от after it.
        ''' </summary>
        Private Function GetSummaryTableFilename(ByVal dsDeptor As DeptorDS.DeptorRow) As String
            Dim deptorName = String.Empty
            If Not dsDeptor.IsnameNull Then
                deptorName = dsDeptor.name
            End If
            If Global.OBVEVO.Data.BO.DeptorBO.IsPhysical(dsDeptor) Then
                deptorName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(deptorName, OBVEVO.Domain.Declension.Padezh.Dative)
            End If

            Return PathHelper2.ReplaceInvalidFileNameChars(String.Format("Сводный_анализ_дебиторской_задолженности_перед_{0}_от_{1}_{2}", deptorName, Date.Now.ToShortDateString(), Date.Now.Ticks.ToString()).Replace(" "c, "_"c).Replace("__", "_"), "_"c)
        End Function

        ''' <summary>
        ''' Loads all debtors' debt records of the current procedure for the summary export.
        ''' </summary>
        Private Function GetDebtorsDebt() As OBVEVO.Data.DeptorsDebtDS
            Return BO.DeptorDebtsBO.GetByManProcId(AMAState.ManProcId)
        End Function

        ''' <summary>
        ''' Deletes the selected item rows after confirmation and needs the Delete right. The
        ''' transaction list is reset before the access check so that it starts empty for this run.
        ''' </summary>
        Protected Sub DeleteSelectedItems()
            mlistRowDocArchive = New List(Of System.Guid)

            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Delete) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            ' String.Empty here means linked transactions exist, so a custom dialog asks whether
            ' to delete them too. Otherwise the plain yes/no question uses the text that was
            ' built.
            Dim msgInf As String = GetDeleteMessage()
            If msgInf = String.Empty Then
                Dim caption As String = "Помощник арбитражного управляющего"
                Dim msg As String = "Вы действительно хотите удалить выделенные объекты?" & vbCrLf & "У данных объектов есть связанные записи"
                Dim okName As String = "Удалить только объекты"
                Dim cancelName As String = "Удалить объекты и доходы"
                Dim ntype As Integer = 468
                ' A single selection refines the wording: exactly one linked transaction gets the
                ' singular income text, and more than one gets the text about records. The button
                ' captions and ntype change with it.
                If AMAState.SelectedRows.Count = 1 Then
                    Dim row As ItemListDS.ItemListRow = CType(AMAState.SelectedRows(0), ItemListDS.ItemListRow)
                    If mlistRowDocArchive.Count = 1 Then
                        msg = "Вы действительно хотите удалить объект " & row.name & "?" & vbCrLf & "У данного объекта есть связанный доход"
                        okName = "Удалить объект"
                        cancelName = "Удалить объект и доход"
                        ntype = 408
                    Else
                        msg = "Вы действительно хотите удалить объект " & row.name & "?" & vbCrLf & "У данного объекта есть связанные записи"
                        okName = "Удалить только объект"
                        cancelName = "Удалить объект и записи"
                        ntype = 450
                    End If
                End If
                Dim form1 As New FormCustomDialog(caption, msg, okName, cancelName, System.Drawing.SystemIcons.Question, ntype, 0, True, True)
                form1.ShowDialog()
                Dim dlgresult As FormCustomDialog.CustomDialogResults = form1.CustomDialogResult
                ' A result cast from 2 stops with nothing deleted. A result cast from 1 first
                ' deletes the collected transactions. Any other result skips that step and deletes
                ' only the items.
                Select Case dlgresult
                    Case CType(2, FormCustomDialog.CustomDialogResults)
                        Exit Sub
                    Case CType(1, FormCustomDialog.CustomDialogResults)
                        BO.AccountTransactionBO.Delete(mlistRowDocArchive)
                End Select
                Dim refresh As Boolean = False

                For Each row As ItemListDS.ItemListRow In AMAState.SelectedRows
                    If row.item_id <> System.Guid.Empty Then
                        ' Uses Or, not OrElse, so DeleteRow runs for every row even once refresh
                        ' is True. An exception partway through leaves the earlier rows deleted
                        ' and skips the refresh, and DoCommand shows the error.
                        refresh = refresh Or DeleteRow(row)
                    End If
                Next
                If refresh Then
                    DoCommand("Refresh")
                End If

            ElseIf Alert.YesNo(AMAState.MainForm, msgInf) Then
                ' Same loop as above, for the case with no linked transactions.
                Dim refresh As Boolean = False

                For Each row As ItemListDS.ItemListRow In AMAState.SelectedRows
                    If row.item_id <> System.Guid.Empty Then
                        refresh = refresh Or DeleteRow(row)
                    End If
                Next
                If refresh Then
                    DoCommand("Refresh")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes one row from storage, logs the deletion and removes the row's photo attachment
        ''' folder. Returns True whenever it finishes, so callers refresh after any deletion.
        ''' </summary>
        Protected Function DeleteRow(ByVal row As ItemListDS.ItemListRow) As Boolean
            If row.group_id = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt) Then
                ' The debt record is read before Delete so that the action log still receives the
                ' deleted data.
                Dim dsRow As DeptorsDebtDS.DeptorsDebtRow = BO.DeptorDebtsBO.GetByID(row.item_id).DeptorsDebt(0)
                Global.OBVEVO.Data.BO.DeptorDebtsBO.Delete(row.item_id)
                Global.GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveDebtorDebtInfoInDB(AMAState.ManProcId, WorkspaceState.CurrentUser.Id, OBVEVO.Domain.Logs.ActionType.DeleteRecord,
                                                                                                       dsRow, Nothing)
            Else
                OBVEVO.Data.BO.ItemListBO.Delete(row.item_id)
                Global.GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveItemListInfoInDB(AMAState.ManProcId, WorkspaceState.CurrentUser.Id, OBVEVO.Domain.Logs.ActionType.DeleteRecord,
                                                                                                     row, Nothing)
            End If

            ' Удаление вложений.
            AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath(row.manproc_id, row.item_id, AttachedFilePath.Photo), AMAState.MainForm)

            Return True
        End Function

        ''' <summary>
        ''' Deletes the current custom group only when it holds no items, and needs the Delete
        ''' right. For a non-custom or missing group nothing is shown.
        ''' </summary>
        Private Sub DeleteGroup()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Delete) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            Dim groupRow As ItemGroupDS.ItemGroupRow = FindCurrentItemGroupRow(AMAState.CurrentRow)

            If groupRow IsNot Nothing Then
                ' The item count is read from storage by the group's procedure and id, not from
                ' the grid.
                Dim objRowsDS As ItemListDS = BO.ItemListBO.GetByGroup(groupRow.manproc_id, groupRow.group_id)
                If objRowsDS.ItemList.Count > 0 Then
                    Dim msg As String = ""
                    ' The Russian plural is picked from the last digit of the count: 1 gives
                    ' объект, 2 to 4 give объекта, and 0 and 5 to 9 give объектов. For example, 3
                    ' gives "Группа содержит 3 объекта".
                    Dim obj As String = IIf(objRowsDS.ItemList.Count = 1, "этот объект.", "эти объекты.")

                    Select Case (objRowsDS.ItemList.Count Mod 10)
                        Case 0, 5, 6, 7, 8, 9
                            msg = "объектов"
                        Case 1
                            msg = "объект"
                        Case 2, 3, 4
                            msg = "объекта"
                    End Select

                    Alert.Warning(AMAState.MainForm, "Группа содержит " & objRowsDS.ItemList.Count & " " & msg & ". Чтобы удалить группу сначала удалите " & obj)
                ElseIf Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите удалить группу?") Then
                    ' Checks again that the group is custom before deleting, although
                    ' FindCurrentItemGroupRow already returns Nothing for other groups.
                    If Not groupRow Is Nothing AndAlso groupRow.iscustom = True Then
                        BO.ItemGroupBO.Delete(groupRow.group_id)
                        DoCommand("Refresh")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Loads the group record for the row's group_id, but only for an ItemListRow whose group
        ''' is flagged custom; a null flag or any other row type gives Nothing. Throws if GetById
        ''' returns no row.
        ''' </summary>
        Private Function FindCurrentItemGroupRow(ByVal currentRow As System.Data.DataRow) As ItemGroupDS.ItemGroupRow
            If TypeOf currentRow Is ItemListDS.ItemListRow Then
                Dim row As ItemListDS.ItemListRow = CType(currentRow, ItemListDS.ItemListRow)
                If row.Isg_iscustomNull OrElse Not row.g_iscustom Then
                    Return Nothing
                End If
                Dim s As ItemGroupDS = BO.ItemGroupBO.GetById(row.group_id)
                Return s.ItemGroup(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns True when something was saved. Editing with an empty item id returns False
        ''' without showing anything. The debtors' debt group always goes to the register, even with
        ''' an existing item id, and every other group opens ItemEditForm.
        ''' </summary>
        Public Shared Function ShowItemDialog(ByVal create As Boolean, ByVal itemId As Guid, ByVal groupId As Guid, ByVal manProcId As Guid, ByVal owner As Form) As Boolean
            Dim result As Boolean
            If Not create AndAlso itemId = Guid.Empty Then
                result = False
            ElseIf groupId = DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt) Then
                result = ShowDebtorDebtRegister(owner, manProcId)
            Else
                Dim editForm As New ItemEditForm(itemId, groupId, manProcId, Nothing, False, False)
                result = editForm.ShowDialog(owner) = DialogResult.OK
            End If
            Return result
        End Function

        ''' <summary>
        ''' Support counts as active while MaxSupportDate is not before now. That flag, the current
        ''' licence id, the user id and two bridge objects are passed to the register form. Returns
        ''' True only for DialogResult.OK.
        ''' </summary>
        Public Shared Function ShowDebtorDebtRegister(ByVal owner As Form, ByVal manProcId As Guid) As Boolean
            Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
            Dim debtBridge As New DebtorDebtBridge()
            Dim saleObjectBridge As New SaleObjectKmBridge()
            Dim isSupportActive As Boolean = WorkspaceState.MaxSupportDate >= Date.Now
            Dim register As New Global.GARTARO.Data.CS.DebitorDebt.Forms.FormDebtorDebtRegister(manProcId, WorkspaceState.CurrentUser.Id, licenseId, isSupportActive, debtBridge, saleObjectBridge)
            Return register.ShowDialog(owner) = DialogResult.OK
        End Function

        ''' <summary>
        ''' Using disposes the form once it closes, and only its result is kept.
        ''' </summary>
        Public Shared Function ShowDebtorDebtProps(ByVal itemId As Guid, ByVal manProcId As Guid, ByVal procedureId As Guid, ByVal owner As Form) As Boolean
            Dim debtBridge As New DebtorDebtBridge()
            Dim saleObjectBridge As New SaleObjectKmBridge()
            Dim result As DialogResult
            Using propsForm As New Global.GARTARO.Data.CS.DebitorDebt.Forms.FormDebtorDebtProps(manProcId, itemId, procedureId, WorkspaceState.CurrentUser.Id, debtBridge, saleObjectBridge)
                result = propsForm.ShowDialog(owner)
            End Using
            Return result = DialogResult.OK
        End Function

        ''' <summary>
        ''' Create mode builds a new group dataset with one fresh row. Edit mode loads the row's
        ''' group and returns False at once if that group is not custom. After the form closes
        ''' without Cancel, a duplicate name is checked only when creating, the row's fields are
        ''' filled from the form, and the row is saved by Create or Update. Cancel returns False and
        ''' saves nothing.
        ''' </summary>
        Public Shared Function ShowGroupEditor(ByVal manProcId As Guid, ByVal owner As Form, Optional ByVal create As Boolean = False, Optional ByVal row As System.Data.DataRow = Nothing) As Boolean
            Dim result As Boolean
            Dim groupData As ItemGroupDS
            Dim groupRow As ItemGroupDS.ItemGroupRow
            Dim propertyForm As New ItemGroupPropertyForm(manProcId)
            If create Then
                groupData = New ItemGroupDS()
                groupRow = BO.ItemGroupBO.NewItemGroupRow(groupData)
                groupData.ItemGroup.AddItemGroupRow(groupRow)
            Else
                Dim itemRow As ItemListDS.ItemListRow = CType(row, ItemListDS.ItemListRow)
                If itemRow.Isg_iscustomNull OrElse Not itemRow.g_iscustom Then
                    Return False
                End If
                groupData = BO.ItemGroupBO.GetById(itemRow.group_id)
                groupRow = groupData.ItemGroup(0)
                propertyForm.LoadItemGroup(CType(groupData.ItemGroup.Rows(0), ItemGroupDS.ItemGroupRow))
            End If

            ' The form is shown without an owner argument, so owner only affects the cursor and
            ' the warning below.
            If propertyForm.ShowDialog() = DialogResult.Cancel Then
                result = False
            Else
                ' owner may be Nothing, so the wait cursor is set, and later reset, only when
                ' there is one. The Finally also restores the cursor after the early
                ' duplicate-name return.
                If owner IsNot Nothing Then
                    owner.Cursor = System.Windows.Forms.Cursors.WaitCursor
                End If
                Try
                    ' Existence is checked by procedure and name, and only for new groups;
                    ' renaming an existing group is not checked.
                    If create AndAlso BO.ItemGroupBO.Exists(manProcId, propertyForm.GroupName) Then
                        Alert.Warning(owner, "Группа с таким именем уже существует.")
                        Return False
                    End If
                    groupRow.name = propertyForm.GroupName
                    ' group_type is set to 0 first and then replaced by the parent group's type,
                    ' so the saved value comes from ParentGroup.
                    groupRow.group_type = 0
                    groupRow.showall = False
                    ' Every saved group is marked custom, which is what later lets this controller
                    ' edit and delete it.
                    groupRow.iscustom = True
                    groupRow.manproc_id = manProcId
                    groupRow.kind = CInt(propertyForm.Kind)
                    groupRow.parent_group_id = propertyForm.ParentGroup.group_id
                    groupRow.group_type = propertyForm.ParentGroup.group_type
                    If create Then
                        BO.ItemGroupBO.Create(groupData)
                    Else
                        BO.ItemGroupBO.Update(groupData)
                    End If
                    result = True
                Finally
                    If owner IsNot Nothing Then
                        owner.Cursor = System.Windows.Forms.Cursors.Default
                    End If
                End Try
            End If
            Return result
        End Function

        ''' <summary>
        ''' Needs the Create right and refreshes the grid only when the editor returns OK.
        ''' </summary>
        Public Sub CloneItem()
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return
            End Try

            Dim row As ItemListDS.ItemListRow = CType(AMAState.CurrentRow, ItemListDS.ItemListRow)
            If ShowItemEditor(row, AMAState.MainForm) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Opens ItemEditForm for the row with its sixth argument True, where ShowItemDialog passes
        ''' False. On OK, the content view's CurrentIndex is set to the saved row's item_id. A
        ''' Nothing row or a debtors' debt row returns DialogResult.None without opening a form.
        ''' </summary>
        Public Function ShowItemEditor(ByVal row As ItemListDS.ItemListRow, Optional ByVal owner As IWin32Window = Nothing) As DialogResult
            Dim result As DialogResult
            If row IsNot Nothing AndAlso row.group_id <> DBCommon.GetGuid(OBVEVO.Data.DBCommon.SystemItemGroups.DeptorsDebt) Then
                Dim editForm As New ItemEditForm(row.item_id, row.group_id, row.manproc_id, Nothing, False, True)
                Dim answer As DialogResult = editForm.ShowDialog(owner)
                If answer = DialogResult.OK Then
                    CType(AMAState.ContentView, ItemListView).ContentViewState.CurrentIndex = editForm.ItemListRow.item_id
                End If
                result = answer
            Else
                result = DialogResult.None
            End If
            Return result
        End Function

        ''' <summary>
        ''' Shared action and toolbar definitions. Each id string is a command that DoCommand or
        ''' EnabledCommand handles or passes on to the base class.
        ''' </summary>
        Public Class ActionDefinitions
            Public Shared NewObjectAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewObject", "Объект", String.Empty)
            Public Shared NewDebtAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewDebt", "Дебиторская задолженность", String.Empty)
            Public Shared NewGroupAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("NewGroup", "Группа", String.Empty)
            Public Shared ShowItemPropsAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ShowItemProps", "Свойства объекта", "TOpenInfo.png")
            Public Shared ShowGroupPropsAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ShowGroupProps", "Свойства группы", "TOpenInfo.png")
            Public Shared DebtorDebtSummaryToolbar As ActionToolbar = New ActionToolbar("ShowDebtorDebtSummary", "Сводный анализ дебиторской задолженности", "TBalance.png") With {.IsVisibleText = True}
            Public Shared SummaryTableToolbar As ActionToolbar = New ActionToolbar("SummaryTable", "Сводная таблица", "TBalance.png") With {.IsVisibleText = True}
            Public Shared DeleteCustomItemAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("DeleteCustomItem", "Объект", String.Empty)
            Public Shared DeleteItemToolbar As ActionToolbar = New ActionToolbar("DeleteItem", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared DeleteItemByListToolbar As ActionToolbar = New ActionToolbar("DeleteItemByList", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared DeleteCustomGroupAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("DeleteCustomGroup", "Группа", String.Empty)
            Public Shared CloneItemToolbar As ActionToolbar = New ActionToolbar("CloneItem", "Клонировать", "TClone.png") With {.IsVisibleText = True}
            Public Shared SplitMassaAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("SplitMassa", "Выделить часть объекта", String.Empty)
            Public Shared ChangeGroupAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ChangeGroup", "Изменить группу", String.Empty)
            ''' <summary>
            ''' OtherMenuToolbar and ImportMenuToolbar share the id OtherMenu. The import menu holds
            ''' the same split and change-group actions plus four import actions whose ids come from
            ''' the import command constants.
            ''' </summary>
            Public Shared OtherMenuToolbar As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {SplitMassaAction, ChangeGroupAction}) With {.IsVisibleText = True}
            Public Shared ImportObjectsAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(Global.GARTARO.Common.CS.AppMenuCommands.Import.UniversalFromExcel.MassaObject, "Импорт объектов КМ из MS Excel", String.Empty)
            Public Shared ImportVatAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(Global.GARTARO.Common.CS.AppMenuCommands.Import.UniversalFromExcel.MassaNDS, "Импорт НДС из MS Excel", String.Empty)
            Public Shared ImportCashAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(Global.GARTARO.Common.CS.AppMenuCommands.Import.UniversalFromExcel.MassaCash, "Импорт денежных средств из MS Excel", String.Empty)
            Public Shared ImportDebtAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(Global.GARTARO.Common.CS.AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, "Импорт дебиторской задолженности из MS Excel", String.Empty)

            ''' <summary>
            ''' Its id DeleteMenu is enabled only when the current group is custom, and the menu
            ''' holds the item and group delete actions.
            ''' </summary>
            Public Shared DeleteMenuToolbar As ActionToolbar = New ActionToolbar("DeleteMenu", "Удалить", "TDelete.png", OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {DeleteCustomItemAction, DeleteCustomGroupAction}) With {.IsVisibleText = True}
            ''' <summary>
            ''' No image is passed here, unlike the other toolbars in this class.
            ''' </summary>
            Public Shared ExposureToolbar As ActionToolbar = New ActionToolbar("Exposure", "Подготовить к торгам") With {.IsAdd = True, .IsPrintPlus = False, .IsVisibleText = True, .ToolTipText = "Размещение данных на Витрине LORDATEC для подготовки КМ к торгам"}
            Public Shared ImportMenuToolbar As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {SplitMassaAction, ChangeGroupAction, ImportObjectsAction, ImportVatAction, ImportCashAction, ImportDebtAction}) With {.IsVisibleText = True}
        End Class

    End Class
End Namespace
