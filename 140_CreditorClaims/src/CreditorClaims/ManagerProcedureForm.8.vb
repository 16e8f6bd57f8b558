Imports System.Web.Script.Serialization
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.FM
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces
Imports GARTARO.AutomationEFRSB.Controllers
Imports log4net
Imports GARTARO.Domain
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission.PermissionChecker

Namespace CreditorClaims


    Partial Public Class ManagerProcedureForm
        Inherits Form
        Implements IManagerProcedurePropsExternal, IManagerProcedureForm



#Region " Member Definitions "

#End Region

#Region " Event Handlers "
        Private Sub OnMoveProcedureClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMove.Click

            If Settings.Instance.IsLocalDB Then
                Alert.Warning(Me, "Перевод процедуры недоступен в автономном режиме. Для перевода процедуры перейдите в основной режим.")
                Exit Sub
            End If

            Try
                If g_IsEnterprise AndAlso Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Warning(Me, NotEnoughEmplAccessLevel())
                Exit Sub
            End Try

            Try
                ' проверим, есть ли процедуры для перевода, если нет, то выводим сообщение и выходим
                Dim row = BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0)

                Dim procList = BO.ManagerProcedureBO.GetProceduresForMove(row.manager_id, row.deptor_id, row.procedure_id)
                If procList.Count = 0 Then
                    Alert.Info(Me, "Не найдена процедура для перевода. Перевод невозможен.")
                    Exit Sub
                End If
            Catch ex As Exception
                ' If the lookup fails, the error is only logged and the move dialog still opens.
                _log.ErrorFormat("Ошибка при получении списка доступных для перевода процедур: {0}", ex)
            End Try

            Dim procDataForMove As ManProcMoveProcedure = Nothing
            Dim dlgResult As DialogResult = DialogResult.None
            Using moveProcForm As New MoveProcedureForm(_manProcId)
                dlgResult = moveProcForm.ShowDialog(Me)
                procDataForMove = moveProcForm.MoveProcedureData
            End Using
            ' Set whatever the dialog returns, so the caller sees MoveProcedure even after Cancel.
            LastAction = ProcedureChange.MoveProcedure 'ставим отметку, что изменения были
            If dlgResult = DialogResult.OK Then
                _newProcedureTypeId = procDataForMove.NewProcedureType.TypeId

                Dim FreeSpaceEnougth As Long
                Try
                    FreeSpaceEnougth = PhotoBO.IsDiskFreeSpaceEnougth(_managerId, _procedureId, _deptorId)
                    If FreeSpaceEnougth < 0 Then
                        ' A negative result is the shortfall in bytes, shown in KB: -5120 gives 5
                        ' KB. The move stops before anything is changed.
                        Dim SizeNeedToFree As Long = CLng(FreeSpaceEnougth * -1 / 1024)
                        MessageBox.Show(Me, String.Format("Недостаточно места на диске для копирования фотографий. Освободите {0} КБ ", SizeNeedToFree), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                Catch ex As BOException
                    If ex.Message = "Folder in recycle" Then
                        ' CopyPhotos is the negation of the answer. "No" sets it True and cancels
                        ' the move. "Yes" leaves it False and continues.
                        CopyPhotos = Not (Alert.YesNo(Me, "Папка с фотографиями объектов КМ не найдена, возможно она была удаленна. Продолжить перевод процедуры?"))

                        If CopyPhotos Then
                            Exit Sub
                        End If
                    Else
                        ' Any other BOException leaves the click handler unhandled.
                        Throw
                    End If
                End Try

                ' Keeps the procedure type id from before the move, since _procedureId is
                ' overwritten below; the check on _measures compares it with the procedure type
                ' guids.
                OriginalDeptorId = _procedureId
                ' While _procedureState is 1 or 3, ExecuteAppealCommand does not write appeals to
                ' the database. So after a move, appeal edits stay in memory.
                _procedureState = 3

                ' This branch does not call ManagerProcedureBO.Move. It rewrites the loaded row to
                ' the Observation type and fills the tabs from the move data. Every other pair of
                ' types goes through Move below.
                If (procDataForMove.CurrentProcedureType.TypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso procDataForMove.NewProcedureType.TypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
                    ' _procedureId and procedure_id hold the procedure type id, which is why they
                    ' are compared with ManagerProcedureType guids.
                    _procedureId = procDataForMove.NewProcedureType.TypeId
                    _managerProcedureRow.procedure_id = procDataForMove.NewProcedureType.TypeId
                    Dim prcDs As ProcedureDS = BO.ProcedureBO.GetById(procDataForMove.NewProcedureType.TypeId, Nothing)
                    If prcDs.Procedure.Count > 0 Then
                        Dim prcRow As ProcedureDS.ProcedureRow = prcDs.Procedure(0)
                        _managerProcedureRow.p_name = prcRow.shortname

                        If Not prcRow.Isparent_idNull Then
                            _managerProcedureRow.p_parent_id = prcRow.parent_id
                        Else
                            _managerProcedureRow.Setp_parent_idNull()
                        End If
                        _managerProcedureRow.p_readablename = prcRow.name
                    End If
                    _managerProcedureRow.manproc_id = _manProcId
                    _managerProcedureRow.Setregistryclose_dateNull()

                    Dim deptorDs As DeptorDS = BO.DeptorBO.GetById(_deptorId)
                    Dim deptorRw As DeptorDS.DeptorRow = deptorDs.Deptor(0)
                    ' In this branch _procedureId was just set to Observation, so this check
                    ' always passes.
                    If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                   _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                   _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                        If String.IsNullOrEmpty(deptorRw.last_name) OrElse String.IsNullOrEmpty(deptorRw.first_name) OrElse
                           String.IsNullOrEmpty(deptorRw.middle_name) Then
                            Dim regex As New System.Text.RegularExpressions.Regex("\s")
                            ' Splits on whitespace into at most 3 parts, and the rest stays in the
                            ' last part: "A B C D" gives "A", "B", "C D". All three name fields
                            ' are overwritten, even if only one was empty.
                            Dim fioarray As String() = regex.Split(deptorRw.name, 3)
                            If fioarray.Length > 0 Then
                                deptorRw.last_name = fioarray(0)
                            End If
                            If fioarray.Length > 1 Then
                                deptorRw.first_name = fioarray(1)
                            End If
                            If fioarray.Length > 2 Then
                                deptorRw.middle_name = fioarray(2)
                            End If
                            ' The debtor is saved only when at least one name part was empty.
                            BO.DeptorBO.Update(deptorDs, BO.DeptorBO.NeedUseNewMethod(Launcher.GenerationMode.Default2))
                        End If
                    End If

                    Me.FillTabsForMove(procDataForMove)

                    'здесь нужно перейти на вкладку Общая информация
                    tabProps.SelectedIndex = 0
                Else
                    'вернет перенесенную процедуру, может вернуть новый (Guid) Id.Т. к. при переводе на Конкурсное произ-во будет создана новая процедура
                    _managerProcedureRow = BO.ManagerProcedureBO.Move(_managerId, _procedureId, _deptorId, _newProcedureTypeId)

                    _procedureId = _managerProcedureRow.procedure_id

                    LastAction = ProcedureChange.MoveProcedure 'ставим отметку, что изменения были

                    ' The list of measures is kept only when moving from PhysDebtMeasures to
                    ' LawExp; any other pair of types clears it, because either negated test is
                    ' enough.
                    If (Not OriginalDeptorId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                    Not _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) Then
                        _measures.Clear()
                    End If

                    Dim ds As DeptorDS = BO.DeptorBO.GetById(_deptorId)
                    Dim row As DeptorDS.DeptorRow = ds.Deptor(0)
                    If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                       _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                       _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                        If String.IsNullOrEmpty(row.last_name) OrElse String.IsNullOrEmpty(row.first_name) OrElse
                           String.IsNullOrEmpty(row.middle_name) Then
                            Dim regex As New System.Text.RegularExpressions.Regex("\s")
                            Dim fioarray As String() = regex.Split(row.name, 3)
                            If fioarray.Length > 0 Then
                                row.last_name = fioarray(0)
                            End If
                            If fioarray.Length > 1 Then
                                row.first_name = fioarray(1)
                            End If
                            If fioarray.Length > 2 Then
                                row.middle_name = fioarray(2)
                            End If
                            BO.DeptorBO.Update(ds, BO.DeptorBO.NeedUseNewMethod(Launcher.GenerationMode.Default2))
                        End If
                    End If
                    Me.MoveProcedure2(procDataForMove)
                End If

                ' This runs after both branches. The debtor is read again so that the name update
                ' above is included before the JSON is rewritten with deceased set.
                If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                    Dim ds As DeptorDS = BO.DeptorBO.GetById(_deptorId)
                    Dim row As DeptorDS.DeptorRow = ds.Deptor(0)

                    Dim physModel As OBVEVO.Domain.Debtor.DebtorPhysicalModel = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorPhysicalModel)(row.json)
                    physModel.deceased = True
                    row.json = Newtonsoft.Json.JsonConvert.SerializeObject(physModel)
                    BO.DeptorBO.Update(ds, BO.DeptorBO.NeedUseNewMethod(Launcher.GenerationMode.Default2))
                End If
            End If
        End Sub
        Private Sub OnCloseProcedureClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

            Try
                If g_IsEnterprise AndAlso Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonLeader.Update) Then
                    Alert.Warning(Me, NotEnoughLeaderAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Warning(Me, NotEnoughLeaderAccessLevel())
                Exit Sub
            End Try

            Try
                ' A failure to create the archive folder only warns, and closing still goes ahead.
                ' Only ArgumentException is caught here.
                BO.FileStorageBO.InitArchFolder(_managerId)
            Catch ex As ArgumentException
                _log.Error(ex)
                Alert.Warning(Me, "Не удалось создать архив: " + ex.Message)
            End Try
            ' Passing Not closed toggles the state: an open procedure is closed and a closed one
            ' is reopened. _managerProcedureRow still holds the state from before the toggle until
            ' ShowExistingProcedure reloads it.
            BO.ManagerProcedureBO.CloseProcedure(_managerId, _procedureId, _deptorId, Not _managerProcedureRow.closed)

            If _managerProcedureRow.p_shortname = "КП" Or _managerProcedureRow.p_shortname = "ОД" AndAlso Not _managerProcedureRow.closed AndAlso BO.ManagerProcedureBO.CheckDeptorClosed(_deptorId) Then
                BO.DeptorBO.Close(_deptorId, Not _managerProcedureRow.closed)
            End If

            ' Reopening: the debtor is reopened too when CheckDeptorClosed reports it as not
            ' closed.
            If _managerProcedureRow.closed = True Then
                If BO.ManagerProcedureBO.CheckDeptorClosed(_deptorId) = False Then
                    BO.DeptorBO.Close(_deptorId, False)
                End If
            End If

            Me.ShowExistingProcedure()
        End Sub
        Public Sub DeleteProcedure() Implements IManagerProcedureForm.DeleteProcedure
            Try
                If g_IsEnterprise AndAlso Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.ManagerProcedure.Delete) Then
                    Alert.Warning(Me, "Доступ запрещен. Удалить процедуру может только суперпользователь или руководитель данной процедуры.")
                    ' Resetting DialogResult keeps the hosting dialog open after a refusal.
                    DialogResult = DialogResult.None
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Warning(Me, "Доступ запрещен. Удалить процедуру может только суперпользователь или руководитель данной процедуры.")
                DialogResult = DialogResult.None
                Exit Sub
            End Try
            If Alert.YesNo(Me, "ПОСЛЕ УДАЛЕНИЯ ПРОЦЕДУРЫ ВЕРНУТЬ ДАННЫЕ НЕВОЗМОЖНО" & vbNewLine &
                    "ЕСЛИ ВЫ СОМНЕВАЕТЕСЬ, ТО НЕ УДАЛЯЙТЕ ПРОЦЕДУРУ" & vbNewLine &
                    "При удалении процедуры будут удалены ВСЕ связанные с ней записи, такие как реестр кредиторов, архив документов, делопроизводство, конкурсная масса и так далее…" & vbNewLine & vbNewLine &
                    "Вы уверены, что желаете удалить процедуру?") = True Then

                Try
                    ' Built before the cascade delete, while the procedure's name and short name
                    ' can still be read.
                    Dim msg = BuildDeleteLogMessage()
                    Dim mdl = New ModuleNotifier()
                    mdl.NotifyDeleted(_manProcId, Me)
                    BO.ManagerProcedureBO.CascadeDelete(_managerId, _procedureId, _deptorId, Nothing)
                    EfrsbDemandController.DeleteAllByManProcId(ManProcId, DB.g_Connection, Nothing)
                    LastAction = ProcedureChange.ProcedureDelete
                    ContinueDatesChanged = False

                    LogsController.RecordNewLogInfo(_manProcId, WorkspaceState.CurrentUser.Id, OBVEVO.Domain.Logs.ActionType.Deleted, OBVEVO.Domain.Logs.SectionType.ManagerProcedure, msg, "ManagerProcedure", _manProcId, Guid.Empty, DateTime.MinValue, "")
                    Close()
                Catch ex As IO.IOException
                    _log.Error(ex)
                    Alert.Warning(Me, ex.Message)
                End Try
            End If
        End Sub

        Private Function BuildDeleteLogMessage() As String
            Dim text = $"Процедура {ManagerProcedurePropsRow.d_name}, {ManagerProcedurePropsRow.p_shortname} удалена пользователем {WorkspaceState.CurrentUser.Login}"
            Return text
        End Function

#Region "Group / Sort in teamgrid"
        Private Sub OnSortPopupClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
            Try
                Call CheckSortMenuItems(mnuSortPopup, ctlTeamGrid)
            Catch exc As Exception
                _log.Error("Error", exc)
            End Try
        End Sub
        Private Sub OnSortMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Call SortGridByHeader(ctlTeamGrid, CType(sender, MenuItem).Text)
            Catch exc As Exception
                _log.Error("Error", exc)
            End Try
        End Sub
        Private Sub SortGridByHeader(ByVal ctlTeamGrid As SingleClickDataGrid, ByVal columnname As String)
            Dim tblStyle As DataGridTableStyle = ctlTeamGrid.TableStyles(0)
            For Each tcolstyle As DataGridColumnStyle In tblStyle.GridColumnStyles
                If tcolstyle.HeaderText = columnname Then
                    SetTableSort(CType(ctlTeamGrid.DataSource, DataTable), tcolstyle.MappingName)
                    Exit Sub
                End If
            Next
            ' An empty header keeps the current sort. If there is none, it falls back to the first
            ' column.
            If String.IsNullOrEmpty(columnname) Then SetTableSort(CType(ctlTeamGrid.DataSource, DataTable), String.Empty)
        End Sub
        Private Sub SetTableSort(ByVal dtSource As DataTable,
            ByVal column As String,
            Optional ByVal bReverseOrder As Boolean = True)

            ' The sort is set on the DataView behind this form's BindingContext, which is the view
            ' the grid shows.
            Dim dv As DataView = CType(CType(Me.BindingContext(dtSource), CurrencyManager).List, DataView)

            If String.IsNullOrEmpty(column) Then
                If String.IsNullOrEmpty(dv.Sort) Then
                    dv.Sort = dtSource.Columns(0).ColumnName
                End If
            Else
                ' A second click on the same column turns the sort descending. A third click no
                ' longer matches "[col] DESC", so it returns to ascending: "name", then "[name]
                ' DESC", then "name".
                If dv.Sort = column Then
                    If bReverseOrder Then
                        dv.Sort = String.Format("[{0}] DESC", column)
                        Exit Sub
                    End If
                End If
                dv.Sort = column
            End If
        End Sub
        Private Sub CheckSortMenuItems(ByVal mnu As ContextMenu, ByVal ctlTeamGrid As DataGrid)
            Dim currentSort As String = CType(CType(Me.BindingContext(ctlTeamGrid.DataSource), CurrencyManager).List, DataView).Sort
            ' Strips the bracketed form back to the column name so it can match MappingName:
            ' "[name] DESC" gives "name".
            If currentSort.StartsWith("[") Then
                currentSort = currentSort.Substring(1, currentSort.IndexOf("]"c) - 1)
            End If

            If ctlTeamGrid.TableStyles(0) Is Nothing Then Exit Sub
            Dim tblStyle As DataGridTableStyle = ctlTeamGrid.TableStyles(0)
            Dim colStyle As DataGridColumnStyle
            For Each colStyle In tblStyle.GridColumnStyles
                If colStyle.MappingName = currentSort Then
                    Dim item As MenuItem = New MenuItem
                    For Each item In mnu.MenuItems
                        item.Checked = item.Text = colStyle.HeaderText
                    Next
                    Exit Sub
                End If
            Next
        End Sub
#End Region

        Private Sub OnDeptorLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            Dim deptorForm As New DebtorForm(_managerId, _deptorId, _procedureId)
            Dim isFoundation = BO.DeptorBO.IsBuilder(_deptorId, Nothing)

            Dim procModelDS = BO.ManagerProcedureBO.GetByManProcId(_manProcId)
            Dim procModel = procModelDS.ManagerProcedure(0)
            Dim publicationDate = Util.GetDate(BO.ManagerProcedureBO.GetRegistryDateClosed(procModel), Util.DateFormat.ShortDate)
            Dim canShowClosedDate As Boolean = False ' Отобразить дату закрытия или нет
            Dim dlgResult As DialogResult = deptorForm.ShowDialog(Me)
            If dlgResult = System.Windows.Forms.DialogResult.OK Then

                Dim isFoundationNew = BO.DeptorBO.IsBuilder(_deptorId, Nothing)

                If Not _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) AndAlso
                    Not _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                    If Not procModel.Ispublication_dateNull Then

                        Dim regDate = procModel.publication_date
                        If regDate.Year > 1900 Then
                            If isFoundation = Not isFoundationNew Then
                                If isFoundationNew = True Then
                                    regDate = procModel.publication_date
                                    regDate = regDate.AddMonths(2)
                                    If regDate.ToShortDateString = publicationDate Then canShowClosedDate = True
                                End If

                                If isFoundationNew = False Then
                                    regDate = procModel.publication_date
                                    regDate = regDate.AddMonths(3)
                                    If regDate.ToShortDateString = publicationDate Then canShowClosedDate = True
                                End If
                            End If
                        End If
                    End If
                End If

                LastAction = ProcedureChange.DeptorChanged 'ставим отметку, что изменения были
            End If
        End Sub

        Private Sub OnProcedureCardClick(sender As System.Object, e As System.EventArgs) Handles btnPackageRequests.Click
            Try
                If g_IsEnterprise AndAlso Not IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.Warning(Me, NotEnoughEmplAccessLevel())
                Exit Sub
            End Try
            Try
                ' Nothing is read from the page or opened until all tabs have loaded.
                If Me._isAllTabsReady = False Then Exit Sub
                Dim result As String = CStr(wbMainInfo.InvokeScript("return window.getContentFromTab();"))
                _generalTab = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ManProcGeneralTab)(result)

                Dim caseNumber As String = _generalTab.CourtCaseNumber
                Dim beginFoundationDate As String = _generalTab.BeginFoundation.DocDate 'Дата поступления заявления в суд
                Dim declarationDate As String = _generalTab.DeclarationDate 'Дата вынесения опр. о принятии
                ' With no declaration date, the user is asked for one. It is saved to the database
                ' at once and pushed back into the page so both stay in step.
                If String.IsNullOrEmpty(declarationDate) Then
                    Dim fltDate As New DeclarationDateDialog(caseNumber, beginFoundationDate, declarationDate, True)
                    If fltDate.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        Try
                            _generalTab.DeclarationDate = fltDate.txtDate.Text
                            DBCommon.SetDbValue(_managerProcedureData.ManagerProcedure(0), "declaration_date", fltDate.txtDate.Text, DBCommon.DBTypeEnum.DateTime)
                            BO.ManagerProcedureBO.Update(_managerProcedureData, Nothing)
                            wbMainInfo.InvokeVoidScript("window.setContentForTab", Newtonsoft.Json.JsonConvert.SerializeObject(_generalTab))
                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при установке даты приёма заявления о банкротстве")
                        End Try
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")
            End Try
            ' An invalid form is not saved, but the packet request window still opens, and the
            ' card closes afterwards.
            Dim isValidated As Boolean = IsFormValidated()
            If isValidated AndAlso ShouldOpenMeasures Then
                Me.SaveClick(Me, Nothing)
            End If

            Dim du As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            ' Physical-person procedures use the union packet request unless the old mode is
            ' turned on in settings.
            If DBCommon.ProcedureForPhysical(_procedureId) AndAlso Not Settings.Instance.UseOldPacketRequest Then
                Dim rp As New PacketRequestBridge(_managerId, _deptorId, _manProcId, _procedureId, Me)
                Dim exp As GARTARO.PacketRequest.Forms.UnionPacketRequestExternal = GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, rp, Nothing, False)
                du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FillingPacketRequestCorrector, Nothing)
                Using frm As New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(exp, OBVEVO.WebForms.Helpers.PathHelper.FormsPath, OBVEVO.Domain.PacketRequest.PacketRequestKind.Union)
                    rp.SetOwner(frm)
                    frm.ShowDialog(Me)
                End Using
            Else
                du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.LetterOfGuarantees, Nothing)
                If HasExtendedStatistics Then
                    du.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.LetterOfGuaranteesBankruptcyFoundation, Nothing)
                End If

                Dim frm As New PacketRequestForm(_manProcId, _managerId, _deptorId, _procedureId, PartyKind.Debtor, Nothing)
                ' OK from the old packet request window closes the card.
                If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    LastAction = ProcedureChange.PacketRequest 'ставим отметку, что изменения были
                    Me.Close()
                End If
            End If
            If Not isValidated Then Me.Close()
        End Sub
#End Region

#Region " Methods "
        Private Sub LoadAppealsJson(miserialized As String)
            ' An empty or missing value leaves _appeals and the list as they were.
            If miserialized Is Nothing Or String.IsNullOrEmpty(miserialized) Then
                Exit Sub
            End If
            Try
                Dim js As New JavaScriptSerializer()
                _appeals = js.Deserialize(Of List(Of AppealItem))(miserialized)
                RefreshAppealsList()
            Catch ex As Exception
                ' Any parse failure is reported as a BOException, and the original is kept as the
                ' inner exception.
                Throw New BOException("Ошибка при получении жалоб АУ", ex)
            End Try
        End Sub
        Private Sub RefreshAppealsList()
            lstAppeals.Items.Clear()
            ' True for procedures that are not physical. Only then are the article and review date
            ' shown.
            Dim IsPhysDebtAppeal As Boolean =
                Not DBCommon.ProcedureForPhysical(Me.ProcedureId)
            For Each rcpt As AppealItem In _appeals
                Dim newrow As String = String.Empty
                If Not String.IsNullOrEmpty(rcpt.СведенияОЗаявителе) Then
                    newrow = newrow + rcpt.СведенияОЗаявителе
                    newrow += ", "
                End If
                If IsPhysDebtAppeal AndAlso Not String.IsNullOrEmpty(rcpt.Статья) Then
                    newrow = newrow + rcpt.Статья
                    newrow += ", "
                End If
                If Not String.IsNullOrEmpty(rcpt.ДатаПоступленияЖалобы) Then
                    newrow += rcpt.ДатаПоступленияЖалобы
                    newrow += ", "
                ElseIf IsPhysDebtAppeal AndAlso Not String.IsNullOrEmpty(rcpt.ДатаРассмотрения) Then
                    newrow += rcpt.ДатаРассмотрения
                    newrow += ", "
                End If
                ' Removes the trailing separator: "applicant, article, " gives "applicant,
                ' article".
                newrow = newrow.Trim(" "c, ","c)
                If String.IsNullOrEmpty(newrow) Then
                    ' With nothing to show, the item is numbered by its 1-based position in the
                    ' list.
                    newrow = "Жалоба на действия (бездействие) АУ №" & (lstAppeals.Items.Count + 1).ToString
                End If

                lstAppeals.Items.Add(newrow)
            Next
        End Sub
        Private Sub OnAppealsSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstAppeals.DoubleClick
            ' -1 means no item is selected.
            If lstAppeals.SelectedIndex <> -1 Then
                EditAppealAt(lstAppeals.SelectedIndex)
            End If
        End Sub
#End Region

#Region "toolbar in teamgrid"
        Private Sub OnAppealsToolbarClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbAppeals.ButtonClick
            ExecuteAppealCommand(CStr(e.Button.Tag))
        End Sub
        Private Sub ExecuteAppealCommand(ByVal command As String)
            Try
                Select Case command
                    Case "AddAppeal"
                        AddAppeal()
                    Case "EditAppeal"
                        EditAppealAt(lstAppeals.SelectedIndex)
                    Case "DeleteAppeal"
                        DeleteAppealAt(lstAppeals.SelectedIndex)
                    Case Else
                        ' Unknown commands end up in the error box below, and nothing is saved.
                        Throw New NotSupportedException("Unknown command")
                End Select
                If _procedureState <> 1 AndAlso _procedureState <> 3 Then
                    DBCommon.SetDbValue(_managerProcedureData.ManagerProcedure(0), "appeals", New JavaScriptSerializer().Serialize(_appeals), DBCommon.DBTypeEnum.String)
                    BO.ManagerProcedureBO.Update(_managerProcedureData, Nothing)
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End Sub
#End Region

    End Class
End Namespace
