' Handles the command buttons and lists of the manager's procedure window: moving a procedure to
' another procedure type, closing or reopening it, deleting it, opening the debtor editor,
' requesting a document packet, sorting the team grid and editing the appeals list. Most handlers
' start with a permission check that runs only when Common.g_IsProPlus is set. An exception thrown
' inside that check is logged and the handler carries on. The handlers read and update fields
' shared with the rest of the class, such as _procedureRow, _procedureTypeId, _formMode, _appeals
' and _procedureDataSet, before passing data to the BO layer. Several handlers record what
' happened in CurrentAction, and some of them close the form.
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.FM
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Namespace ManagerProcedureForms
    Partial Public Class ManagerProcedureForm
        Inherits System.Windows.Forms.Form
        Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Перевод процедуры"

        ''' <summary>
        ''' Stops in local-database mode, checks rights and confirms that a target procedure exists,
        ''' then shows MoveProcedureForm. On OK it checks disk space for photos and then either
        ''' rewrites the current procedure in memory or calls ManagerProcedureBO.Move.
        ''' </summary>
        Private Sub OnMoveProcedureClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMove.Click
            ' This check comes before the permission check, so in autonomous mode no other work is
            ' done.
            If Settings.Instance.IsLocalDB Then
                Alert.Warning(Me, "Перевод процедуры недоступен в автономном режиме. Для перевода процедуры перейдите в основной режим.")
                Return
            End If

            Try
                Dim canSaveOperation As Boolean = True
                ' Only the Return in the denied branch stops the move. If the check itself throws,
                ' the exception is logged and the move continues as if it were allowed.
                If Common.g_IsProPlus Then
                    canSaveOperation = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                    If Not canSaveOperation Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Try
                ' Reloads the procedure row by ManProcId to get the manager, debtor and procedure
                ' ids. An empty result from GetProceduresForMove ends the handler, but an
                ' exception here is only logged and the dialog still opens.
                Dim manProcRow = BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0)
                Dim tableProceduresForMove = BO.ManagerProcedureBO.GetProceduresForMove(manProcRow.manager_id, manProcRow.deptor_id, manProcRow.procedure_id)
                If tableProceduresForMove.Count = 0 Then
                    Alert.Info(Me, "Не найдена процедура для перевода. Перевод невозможен.")
                    Return
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении списка доступных для перевода процедур: {0}", ex)
            End Try

            Dim moveData As ManProcMoveProcedure = Nothing
            Dim frm As MoveProcedureForm
            Dim dr As DialogResult = DialogResult.None

            ' MoveProcedureData is read inside the Using block, before the dialog is disposed.
            frm = New MoveProcedureForm(_manProcId)
            Using frm
                dr = frm.ShowDialog(Me)
                moveData = frm.MoveProcedureData
            End Using
            ' CurrentAction is set to MoveProcedure whatever the dialog result is.
            CurrentAction = ProcedureNotice.MoveProcedure
            If dr = DialogResult.OK Then
                _newProcedureTypeId = moveData.NewProcedureType.TypeId
                Try
                    ' A negative result is a space shortfall, which is divided by 1024 for the KB
                    ' figure in the message. For example, -2048 gives 2048 / 1024, so the message
                    ' shows 2 KB.
                    Dim res As Int64 = PhotoBO.IsDiskFreeSpaceEnougth(_managerId, _procedureTypeId, _deptorId)
                    If res < 0 Then
                        MessageBox.Show(Me,
                            "Недостаточно места на диске для копирования фотографий. Освободите " & CLng(res * -1 / 1024) & " КБ ", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If
                Catch exception As BOException
                    ' Only the BOException with the message "Folder in recycle" is handled; every
                    ' other BOException is rethrown. Answering No stores True in _copyPhotos and
                    ' abandons the move. Answering Yes stores False and the move continues.
                    If exception.Message = "Folder in recycle" Then
                        _copyPhotos = Not Alert.YesNo(Me, "Папка с фотографиями объектов КМ не найдена, возможно она была удаленна. Продолжить перевод процедуры?")
                        If _copyPhotos Then
                            Return
                        End If
                    Else
                        Throw
                    End If
                End Try
                ' The old type is kept in _previousProcedureTypeId before it is overwritten.
                ' _formMode 3 is the value set for a move, and ExecuteAppealCommand does not write
                ' appeals to the database while _formMode is 1 or 3.
                _previousProcedureTypeId = _procedureTypeId
                _formMode = 3
                ' A move from property realization to debt restructuring makes no BO Move call.
                ' Instead, _procedureRow is switched to the new type in memory and the tabs are
                ' refilled through FillTabsForMove. Every other pair of types goes through
                ' ManagerProcedureBO.Move and MoveProcedure2.
                If moveData.CurrentProcedureType.TypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso moveData.NewProcedureType.TypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                    _procedureTypeId = moveData.NewProcedureType.TypeId
                    _procedureRow.procedure_id = moveData.NewProcedureType.TypeId
                    Dim procDs As ProcedureDS
                    procDs = BO.ProcedureBO.GetById(moveData.NewProcedureType.TypeId)
                    ' Copies the short name, readable name and parent id from the procedure
                    ' catalog row. A null parent id stays null on _procedureRow.
                    If procDs.Procedure.Count > 0 Then
                        With procDs.Procedure(0)
                            _procedureRow.p_name = .shortname
                            If Not .Isparent_idNull Then
                                _procedureRow.p_parent_id = .parent_id
                            Else
                                _procedureRow.Setp_parent_idNull()
                            End If
                            _procedureRow.p_readablename = .name
                        End With
                    End If
                    _procedureRow.manproc_id = _manProcId
                    ' The registry close date and the deposit information are cleared for the new
                    ' procedure type.
                    _procedureRow.Setregistryclose_dateNull()
                    _procedureRow.Setinfo_about_depositNull()
                    Dim deptorDs As DeptorDS = BO.DeptorBO.GetById(_deptorId)
                    Dim deptorRow As DeptorDS.DeptorRow = deptorDs.Deptor(0)
                    ' For the three individual-debtor procedure types, if any one name part is
                    ' empty, the full name is split on whitespace into at most three parts. For
                    ' example, "A B C D" gives "A", "B" and "C D", because the third part keeps
                    ' the rest of the name. Two spaces in a row give an empty element.
                    If (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                        _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                        _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) AndAlso
                    (String.IsNullOrEmpty(deptorRow.last_name) OrElse String.IsNullOrEmpty(deptorRow.first_name) OrElse
                    String.IsNullOrEmpty(deptorRow.middle_name)) Then
                        Dim r As New Regex("\s")
                        Dim resultSplit() As String = r.Split(deptorRow.name, 3)
                        If resultSplit.Length > 0 Then
                            deptorRow.last_name = resultSplit(0)
                        End If
                        If resultSplit.Length > 1 Then
                            deptorRow.first_name = resultSplit(1)
                        End If
                        If resultSplit.Length > 2 Then
                            deptorRow.middle_name = resultSplit(2)
                        End If
                        BO.DeptorBO.Update(deptorDs, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
                    End If

                    ' Selecting index 0 moves the user to the first tab after the tabs are
                    ' refilled.
                    Me.FillTabsForMove(moveData)
                    tabProps.SelectedIndex = 0
                Else
                    ' Move returns the new procedure row, and the current type id is then taken
                    ' from that row.
                    _procedureRow = BO.ManagerProcedureBO.Move(_managerId, _procedureTypeId, _deptorId, _newProcedureTypeId)
                    _procedureTypeId = _procedureRow.procedure_id
                    CurrentAction = ProcedureNotice.MoveProcedure

                    ' Measure items are kept only for a move from property realization to deceased
                    ' debtor; every other move clears them.
                    If _previousProcedureTypeId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) _
                        OrElse _procedureTypeId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                        _measureItems.Clear()
                    End If

                    ' The same name split as in the branch above is done here, but after the move
                    ' and against the new procedure type.
                    Dim deptorDs As DeptorDS = BO.DeptorBO.GetById(_deptorId)
                    Dim deptorRow As DeptorDS.DeptorRow = deptorDs.Deptor(0)
                    If (_procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                            _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                            _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) AndAlso
                        (String.IsNullOrEmpty(deptorRow.last_name) OrElse
                         String.IsNullOrEmpty(deptorRow.first_name) OrElse
                         String.IsNullOrEmpty(deptorRow.middle_name)) Then

                        Dim r As New Regex("\s")
                        Dim resultSplit() As String = r.Split(deptorRow.name, 3)
                        If resultSplit.Length > 0 Then
                            deptorRow.last_name = resultSplit(0)
                        End If
                        If resultSplit.Length > 1 Then
                            deptorRow.first_name = resultSplit(1)
                        End If
                        If resultSplit.Length > 2 Then
                            deptorRow.middle_name = resultSplit(2)
                        End If
                        BO.DeptorBO.Update(deptorDs, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
                    End If
                    Me.MoveProcedure2(moveData)
                End If

                ' Runs after both branches. When the target is a deceased-debtor procedure, the
                ' debtor's JSON is read into DebtorPhysicalModel, its deceased flag is set, and
                ' the model is serialized back and saved.
                If _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                    Dim ds = BO.DeptorBO.GetById(_deptorId)
                    Dim row As DeptorDS.DeptorRow = ds.Deptor(0)
                    Dim model As DebtorPhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(row.json)
                    model.deceased = True
                    row.json = JsonConvert.SerializeObject(model)
                    BO.DeptorBO.Update(ds, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
                End If

            End If
        End Sub

        ''' <summary>
        ''' Toggles the closed state: CloseProcedure receives the opposite of _procedureRow.closed.
        ''' The checks after that call read _procedureRow.closed as the state before the toggle, so
        ''' Not closed means the procedure is being closed.
        ''' </summary>
        Private Sub OnCloseProcedureClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

            Try
                Dim canSaveOperation As Boolean = True
                If Common.g_IsProPlus Then
                    canSaveOperation = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonLeader.Update)
                    If Not canSaveOperation Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughLeaderAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Try
                ' If the archive folder cannot be set up, an ArgumentException is logged and shown
                ' to the user, but the close still goes ahead.
                BO.FileStorageBO.InitArchFolder(_managerId)
            Catch ex As ArgumentException
                _log.Error(ex)
                Alert.Warning(Me, "Не удалось создать архив: " & ex.Message)
            End Try
            BO.ManagerProcedureBO.CloseProcedure(_managerId, _procedureTypeId, _deptorId, Not _procedureRow.closed)
            ' Only for the short names "КП" and "ОД", and only when closing, the debtor is closed
            ' as well once CheckDeptorClosed reports that all of its procedures are closed.
            If _procedureRow.p_shortname = "КП" Or
               _procedureRow.p_shortname = "ОД" Then
                If Not _procedureRow.closed Then
                    'определим, можно ли закрыть должника...
                    'т.е. все ли процедуры по данному должнику закрыты
                    Dim bIsDeptorClosed As Boolean

                    bIsDeptorClosed = BO.ManagerProcedureBO.CheckDeptorClosed(_deptorId)
                    If bIsDeptorClosed Then
                        BO.DeptorBO.Close(_deptorId, Not _procedureRow.closed)
                    End If
                End If
            End If
            ' When reopening, if the debtor no longer has all its procedures closed, the debtor is
            ' reopened by passing False to Close.
            If _procedureRow.closed Then
                'определим, можно ли закрыть должника...
                'т.е. все ли процедуры по данному должнику закрыты
                Dim bIsDeptorClosed As Boolean

                bIsDeptorClosed = BO.ManagerProcedureBO.CheckDeptorClosed(_deptorId)
                If Not bIsDeptorClosed Then
                    BO.DeptorBO.Close(_deptorId, False)
                End If
            End If

            ' Redisplays the properties so that the new closed state shows on the form.
            ShowProcedureProperties()
        End Sub

#End Region

#Region "0032239: При удалении процедуры она не удаляется из папки"

        ''' <summary>
        ''' Checks rights, asks for confirmation, then notifies listeners, cascade-deletes the
        ''' procedure, deletes its EFRSB demands, writes a log record and closes the form. When
        ''' rights are denied, setting DialogResult to None keeps the form open.
        ''' </summary>
        Public Sub DeleteProcedure() Implements IManagerProcedureForm.DeleteProcedure
            Try
                If Common.g_IsProPlus Then
                    Dim IsOperationAvailable As Boolean = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.ManagerProcedure.Delete)
                    If Not IsOperationAvailable Then
                        Alert.Warning(Me, "Доступ запрещен. Удалить процедуру может только суперпользователь или руководитель данной процедуры.")
                        DialogResult = DialogResult.None
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            If Alert.YesNo(Me, "ПОСЛЕ УДАЛЕНИЯ ПРОЦЕДУРЫ ВЕРНУТЬ ДАННЫЕ НЕВОЗМОЖНО" & vbNewLine &
                             "ЕСЛИ ВЫ СОМНЕВАЕТЕСЬ, ТО НЕ УДАЛЯЙТЕ ПРОЦЕДУРУ" & vbNewLine &
                              "При удалении процедуры будут удалены ВСЕ связанные с ней записи, такие как реестр кредиторов, архив документов, делопроизводство, конкурсная масса и так далее…" & vbNewLine & vbNewLine &
                              "Вы уверены, что желаете удалить процедуру?") Then
                Try
                    ' The log text is built and the notification is sent before CascadeDelete,
                    ' while ManagerProcedurePropsRow still holds the procedure's data.
                    Dim comment As String = BuildDeleteLogMessage()
                    Dim notifier As New ProcedureNotifier()
                    notifier.NotifyDeleted(_manProcId, Me)

                    BO.ManagerProcedureBO.CascadeDelete(_managerId, _procedureTypeId, _deptorId, Nothing)
                    ' EFRSB demands are removed separately, by ManProcId, on the shared
                    ' connection.
                    EfrsbDemandController.DeleteAllByManProcId(Me.ManProcId, DB.g_Connection, Nothing)
                    CurrentAction = ProcedureNotice.ProcedureDelete
                    ' The unsaved-continuation flag is cleared before Close, so the deleted
                    ' procedure is not treated as having unsaved work.
                    HasUnsavedContinuation = False
                    LogsController.RecordNewLogInfo(_manProcId, WorkspaceState.CurrentUser.Id, ActionType.DeleteRecord, SectionType.Procedures, comment, "ManagerProcedure", _manProcId)

                    Me.Close()
                Catch ex As IOException
                    _log.Error(ex)
                    Alert.Warning(Me, ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Puts the debtor name, the procedure short name and the current user's login into one
        ''' sentence for the delete log entry.
        ''' </summary>
        Private Function BuildDeleteLogMessage() As String
            Return String.Format("Процедура {0}, {1} удалена пользователем {2}", Me.ManagerProcedurePropsRow.d_name, Me.ManagerProcedurePropsRow.p_shortname, WorkspaceState.CurrentUser.Login)
        End Function

#End Region

        ''' <summary>
        ''' When the sort menu opens, the item for the column the team grid is currently sorted by
        ''' is ticked.
        ''' </summary>
        Private Sub OnSortMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
            Try
                MarkCurrentSortMenuItem(mnuSortPopup, ctlTeamGrid)
            Catch ex As Exception
                _log.Error("Error", ex)
            End Try

        End Sub

        Private Sub OnSortMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' The menu item text is expected to equal a column header text, which
                ' SortGridByColumnHeader maps to a column name.
                SortGridByColumnHeader(ctlTeamGrid, DirectCast(sender, System.Windows.Forms.MenuItem).Text)
            Catch ex As Exception
                _log.Error("Error", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Finds the column whose header matches sColName and sorts by its MappingName. An empty
        ''' name applies the default sort. A non-empty name that matches no header changes nothing.
        ''' </summary>
        Private Sub SortGridByColumnHeader(ByVal ctlDataGrid As SingleClickEditGrid, ByVal sColName As String)
            Dim tabstyle As DataGridTableStyle = ctlDataGrid.TableStyles(0)


            For Each tabColStyle As DataGridColumnStyle In tabstyle.GridColumnStyles
                If tabColStyle.HeaderText = sColName Then
                    ApplyDataViewSort(DirectCast(ctlDataGrid.DataSource, DataTable), tabColStyle.MappingName)
                    Exit Sub
                End If
            Next
            If String.IsNullOrEmpty(sColName) Then
                ApplyDataViewSort(DirectCast(ctlDataGrid.DataSource, DataTable), String.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Gets the DataView behind the grid from the form's BindingContext. Choosing the column
        ''' that is already the sort flips it to descending. For example, the sort "name" becomes
        ''' "[name] DESC"; choosing name again no longer matches "name", so the sort goes back to
        ''' "name" ascending. With an empty sSort, the first column is used only if no sort is set
        ''' yet.
        ''' </summary>
        Private Sub ApplyDataViewSort(ByVal dataTable As DataTable, ByVal sSort As String, Optional ByVal bToggleOrder As Boolean = True)
            Dim dv As DataView = CType(Me.BindingContext(dataTable), CurrencyManager).List
            If String.IsNullOrEmpty(sSort) Then
                If String.IsNullOrEmpty(dv.Sort) Then
                    dv.Sort = dataTable.Columns(0).ColumnName
                End If
            Else
                If dv.Sort = sSort Then
                    If bToggleOrder Then
                        dv.Sort = String.Format("[{0}] DESC", sSort)
                    Else
                        dv.Sort = sSort
                    End If
                Else
                    dv.Sort = sSort
                End If
            End If
        End Sub

        Private Sub MarkCurrentSortMenuItem(ByVal mnuSort As ContextMenu, ByVal ctlDataGrid As DataGrid)
            ' Strips the brackets that ApplyDataViewSort adds for descending sorts. For example,
            ' "[name] DESC" becomes "name", so it can be matched against MappingName.
            Dim sort As String = CType(DirectCast(Me.BindingContext(ctlDataGrid.DataSource), CurrencyManager).List, DataView).Sort
            If sort.StartsWith("[") Then
                sort = sort.Substring(1, sort.IndexOf("]"c) - 1)
            End If
            Dim tabstyle As DataGridTableStyle = ctlDataGrid.TableStyles(0)
            If Not tabstyle Is Nothing Then
                For Each colStyle As DataGridColumnStyle In tabstyle.GridColumnStyles
                    If colStyle.MappingName = sort Then
                        ' Ticks exactly the item whose text equals the matched header and unticks
                        ' the others. If no column matches the sort, every tick stays as it was.
                        For Each mni As MenuItem In mnuSort.MenuItems
                            mni.Checked = mni.Text = colStyle.HeaderText
                        Next
                        Exit For
                    End If
                Next
            End If
        End Sub

        Private Sub OnDeptorLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            ' Builder status, the dialog's procedure row and the registry close date are captured
            ' before the dialog opens, so they can be compared with the state after the user edits
            ' the debtor.
            Dim ifrm As New DebtorForm(_managerId, _deptorId, _procedureTypeId)
            Dim bIsBuilder As Boolean = BO.DeptorBO.IsBuilder(_deptorId)
            Dim manprocDS = BO.ManagerProcedureBO.GetByManProcId(_manProcId)
            Dim manprocRow = manprocDS.ManagerProcedure(0)
            Dim curDate As String = Util.GetDate(BO.ManagerProcedureBO.GetRegistryDateClosed(manprocRow))
            Dim res = ifrm.ShowDialog(Me)
            ' The debtor form is disposed explicitly here, because no Using block is used.
            ifrm.Dispose()
            If res = Windows.Forms.DialogResult.OK Then
                Dim isBuilderAfter As Boolean = BO.DeptorBO.IsBuilder(_deptorId)
                ' Date comparisons are skipped for both observation types and when no publication
                ' date is set.
                If Not _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) AndAlso
                    Not _procedureTypeId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) AndAlso
                    Not manprocRow.Ispublication_dateNull Then
                    Dim pd As DateTime = manprocRow.publication_date
                    ' The comparison bIsBuilder = Not isBuilderAfter is True exactly when the
                    ' builder status changed in the dialog. The dates compared are the publication
                    ' date plus two months (became a builder) or plus three months (stopped being
                    ' one). Whatever these comparisons give, an OK result ends with CurrentAction
                    ' set to DeptorChanged.
                    If pd.Year > 1900 AndAlso bIsBuilder = Not isBuilderAfter Then
                        If isBuilderAfter Then
                            pd = manprocRow.publication_date
                            pd = pd.AddMonths(2)
                            If pd.ToShortDateString = curDate Then
                                GoTo Label
                            End If
                        End If
                        If Not isBuilderAfter Then
                            pd = manprocRow.publication_date
                            pd = pd.AddMonths(3)
                            If pd.ToShortDateString <> curDate Then

                            End If
                        End If
                    End If
                End If
Label:          CurrentAction = ProcedureNotice.DeptorChanged
            End If
        End Sub

#Region "Заявка на пакет документов"

        ''' <summary>
        ''' Checks rights, makes sure the declaration date is filled in, saves the form if needed,
        ''' then opens either the union packet-request form or the older PacketRequestForm.
        ''' </summary>
        Private Sub OnPacketRequestClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPackageRequests.Click
            Try
                Dim canSaveOperation As Boolean = True
                If Common.g_IsProPlus Then
                    canSaveOperation = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                    If Not canSaveOperation Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                        Return
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Try
                ' This Return is inside a Try, so it leaves the whole handler and no packet dialog
                ' is shown while the tabs are not ready.
                If Not _isAllTabsReady Then
                    Return
                End If

                ' The general-information tab lives in an embedded browser. Its content comes back
                ' as JSON from getContentFromTab and is deserialized into _generalTab2.
                Dim result As String = CType(BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();"), String)
                _generalTab2 = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(result)

                Dim caseNumber = _generalTab2.CourtCaseNumber
                Dim beginFoundationDate = _generalTab2.BeginFoundation.DocDate
                Dim declarationDate = _generalTab2.DeclarationDate

                ' When the declaration date is empty, the user is asked for it. The value is then
                ' written in three places: into the tab model, into the declaration_date column
                ' (saved through ManagerProcedureBO.Update), and back into the browser tab. A
                ' failure at any of these steps shows a warning and ends the handler.
                If String.IsNullOrEmpty(declarationDate) Then
                    Using dateForm As New DeclarationDateDialog(caseNumber, beginFoundationDate, declarationDate, True)
                    If dateForm.ShowDialog(Me) = DialogResult.OK Then
                        Try

                            _generalTab2.DeclarationDate = dateForm.txtDate.Text

                            DBCommon.SetDbValue(_procedureDataSet.ManagerProcedure(0), "declaration_date",
                                dateForm.txtDate.Text, DBCommon.DBTypeEnum.String)
                            BO.ManagerProcedureBO.Update(_procedureDataSet)

                            BrowserExtension.InvokeVoidScript(wbMainInfo, "window.setContentForTab",
                                JsonConvert.SerializeObject(_generalTab2))
                        Catch ex As Exception
                            _log.ErrorFormat("Ошибка при установке даты приёма заявления о банкротстве: {0}", ex)
                            Alert.Warning(Me, "Ошибка при установке даты приёма заявления о банкротстве: " & ex.Message)
                            Return
                        End Try
                    End If
                    End Using
                End If

            Catch ex As Exception
                ' Errors while reading the tab are only logged, and the packet request continues.
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
            End Try

            ' A valid form is saved before the packet dialog when ShouldRefreshOnLoad is set. An
            ' invalid form is closed after the dialog returns.
            Dim isValid As Boolean = IsFormValid()

            If isValid AndAlso ShouldRefreshOnLoad Then
                SaveProcedure(Me, Nothing)
            End If
            Dim action As MainController = DirectCast(AMABaseController.Instance, MainController)


            ' Individual-debtor procedures use the union form, built through PacketRequestBridge,
            ' unless the setting for the old packet request is on. All other cases use
            ' PacketRequestForm. Statistics are sent to the datamart on both paths.
            If DBCommon.ProcedureForPhysical(_procedureTypeId) AndAlso
                Not Settings.Instance.UseOldPacketRequest Then
                Dim bridge = New PacketRequestBridge(_managerId, _deptorId, _manProcId, _procedureTypeId, Me)
                Dim presenter As GARTARO.PacketRequest.Forms.UnionPacketRequestExternal =
                    GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(
                        DB.g_Connection,
                        bridge)
                action.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.UnionPacketRequest, Nothing)
                Using form As New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(presenter, PathHelper.FormsPath)
                    ' The bridge gets the union form as its owner window before that form is
                    ' shown.
                    bridge.SetOwnerWindow(form)
                    form.ShowDialog(Me)
                End Using
            Else
                action.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PacketRequest, Nothing)
                If IsExtendedStatistics Then
                    action.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.LetterOfGuaranteesBankruptcyFoundation, Nothing)
                End If
                Using ifrm As New PacketRequestForm(_manProcId, _managerId, _deptorId, _procedureTypeId, PartyKind.Debtor, Nothing)

                ' Only an OK from the older form records PacketRequest and closes this window.
                If ifrm.ShowDialog(Me) = DialogResult.OK Then
                    CurrentAction = ProcedureNotice.PacketRequest
                    Me.Close()
                End If
                End Using
            End If

            If Not isValid Then
                Me.Close()
            End If
        End Sub

#End Region

#Region "Жалобы на действия АУ"

        Private Sub LoadAppeals(jsonString As String)
            ' Null or empty input leaves _appeals as it was.
            If jsonString Is Nothing Or String.IsNullOrEmpty(jsonString) Then
                Return
            End If

            Try
                ' The list replaces _appeals as a whole. A deserialization error is wrapped in a
                ' BOException, and in that case the list box is not refreshed.
                _appeals = JsonConvert.DeserializeObject(Of List(Of AppealItem))(jsonString)
                RefreshAppealsList()
            Catch ex As Exception
                Throw New BOException("Ошибка при получении жалоб АУ", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the list box from _appeals. Each label joins the applicant, the article, and
        ''' the receipt date (or, when that is missing, the review date), separated by ", ". The
        ''' article and the review date are used only for procedures that are not individual-debtor
        ''' procedures. For example, an applicant "X" with receipt date "D" and no article gives "X,
        ''' D".
        ''' </summary>
        Private Sub RefreshAppealsList()
            lstAppeals.Items.Clear()

            Dim isInbAm As Boolean = Not DBCommon.ProcedureForPhysical(ProcedureId)

            For Each appeal As AppealItem In _appeals
                Dim appealName As String = String.Empty
                If Not String.IsNullOrEmpty(appeal.СведенияОЗаявителе) Then
                    appealName += appeal.СведенияОЗаявителе
                    appealName += ", "
                End If
                If isInbAm AndAlso Not String.IsNullOrEmpty(appeal.Статья) Then
                    appealName += appeal.Статья
                    appealName += ", "
                End If
                If Not String.IsNullOrEmpty(appeal.ДатаПоступленияЖалобы) Then
                    appealName += appeal.ДатаПоступленияЖалобы
                    appealName += ", "
                Else
                    If isInbAm AndAlso Not String.IsNullOrEmpty(appeal.ДатаРассмотрения) Then
                        appealName += appeal.ДатаРассмотрения
                        appealName += ", "
                    End If
                End If
                ' Trim removes the trailing ", ", and also any spaces or commas at the ends of the
                ' field text itself.
                appealName = appealName.Trim({" "c, ","c})
                If String.IsNullOrEmpty(appealName) Then
                    ' An appeal with no usable fields is numbered by its position in the list,
                    ' starting from 1.
                    appealName = "Жалоба на действия (бездействие) АУ №" & (lstAppeals.Items.Count + 1).ToString()
                End If
                lstAppeals.Items.Add(appealName)
            Next
        End Sub

        Private Sub OnAppealSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAppeals.DoubleClick
            ' SelectedIndex is -1 when no item is selected, so a double-click on empty space does
            ' nothing.
            If Not lstAppeals.SelectedIndex = -1 Then
                EditAppeal(lstAppeals.SelectedIndex)
            End If
        End Sub

        Private Sub OnToolBarButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbAppeals.ButtonClick
            ' The toolbar button's Tag string chooses the command.
            ExecuteAppealCommand(CStr(e.Button.Tag))
        End Sub

        ''' <summary>
        ''' Runs the add, edit or delete command. An unknown tag raises NotSupportedException,
        ''' which, like any other error, is shown through ShowErrorBox.
        ''' </summary>
        Private Sub ExecuteAppealCommand(ByVal commandTag As String)
            Try
                Select Case commandTag
                    Case "AddAppeal"
                        AddAppeal()
                    Case "EditAppeal"
                        EditAppeal(Me.lstAppeals.SelectedIndex)
                    Case "DeleteAppeal"
                        DeleteAppealAt(Me.lstAppeals.SelectedIndex)
                    Case Else
                        Throw New NotSupportedException("Unknown command")
                End Select
                ' Outside modes 1 and 3, the whole appeals list is serialized to JSON into the
                ' appeals column and saved at once after every command.
                If _formMode <> 1 AndAlso
                    _formMode <> 3 Then
                    DBCommon.SetDbValue(_procedureDataSet.ManagerProcedure(0), "appeals",
                                        New JavaScriptSerializer().Serialize(_appeals),
                                    DBCommon.DBTypeEnum.String)
                    BO.ManagerProcedureBO.Update(_procedureDataSet)
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

#End Region

    End Class
End Namespace
