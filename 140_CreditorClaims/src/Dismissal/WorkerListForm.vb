' Shows a debtor's workers in a grid, lets the user paste worker rows from a spreadsheet through
' the clipboard, saves those rows together with the debtor's dismissal date, and starts claim
' registration for one selected worker. Form_Load builds the grid columns from saved or default
' settings, loads rows through onRefreshData, then adds the toolbar, the search control and the
' menus. Pasted lines are parsed into ClipboardDebtorWorker objects, added to the in-memory
' WorkerDS as rows flagged _import, and kept in PendingImports until SaveManagerGroups passes them
' to the controller. Because onRefreshData reloads the dataset, it inserts any pending imports
' again so they stay visible, and the nested cell viewer marks those rows with an ok or error
' icon. Grid selection is mapped back to dataset rows by worker_id and stored in the WorkerState.
Imports OBVEVO.Common
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Analytics
Imports OBVEVO.Common.Util
Imports OBVEVO.Common.Validation
Imports GARTARO.Data.CS.DebtorWorkers.RegisterWorkerClaim
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports Xceed.Grid
Imports GARTARO.Data.CS.DataMart
Imports OBVEVO.Data.CS
Imports CreditorClaims
Imports App.ContractValidation

Namespace Dismissal
Public Class WorkerListForm
    Implements IView

    Public Sub New()
        ' Reports the screen to analytics under the form's caption as set by InitializeComponent.
        ' This constructor leaves m_State and m_Controller unset, so they are only filled by the
        ' overload that takes the debtor and procedure ids.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call 

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Grid column key for the import flag. It is the first column in the default layout, it is
    ''' left out of the search columns, and it is drawn by ExcelStatusCellViewer. It matches the
    ''' "_import" field that InsertRow sets on pasted rows.
    ''' </summary>
    Private Const ColumnName As String = "_import"

    ''' <summary>
    ''' Chosen in the constructor. It is also reachable through the IController-typed Controller
    ''' property, which casts back to WorkerController on set.
    ''' </summary>
    Dim m_Controller As WorkerController = Nothing
    Private m_State As WorkerState = Nothing
    ''' <summary>
    ''' Built in AddSearchControl. ResizeSearchControl returns early while this is still Nothing, so
    ''' an early toolbar Resize event does no harm.
    ''' </summary>
    Private m_sc As SearchControl
    Private m_lt As Xceed.SmartUI.Controls.ToolBar.LabelTool
    ''' <summary>
    ''' Comes from the user's saved "GridWorker" settings, or from the defaults in
    ''' LoadWorkerSettings. It is read by onRefreshData when loading the grid and by
    ''' AddSearchControl when listing searchable columns.
    ''' </summary>
    Public WorkerGridSettings As GridSettings
    ''' <summary>
    ''' Holds the debtor's dismissal date as text. It is set in the constructor from the debtor row,
    ''' kept in step with the text box on every edit, and written back into the text box by each
    ''' onRefreshData.
    ''' </summary>
    Public DismissalDateText As String
    ''' <summary>
    ''' Rows from the last database load plus any pasted rows added by InsertRow. onRefreshData
    ''' replaces the whole dataset, which is why pending imports are inserted again after each load.
    ''' </summary>
    Dim m_ds As WorkerDS
    Dim m_deptorDs As DeptorDS
    ''' <summary>
    ''' Импортированные работники
    ''' </summary>
    Public PendingImports As New List(Of ClipboardDebtorWorker)
    Dim IsValidated As Boolean
    ' лог
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkerListForm))

    ''' <summary>
    ''' Required column order for a pasted table. The text is appended to both messages that report
    ''' unusable clipboard content in ImportFromClipboard.
    ''' </summary>
    Private m_importInstructionWorkers As String = "Для импорта списка работников в таблице должны быть колонки (именно в таком порядке!):" & vbCrLf & vbCrLf &
        "1) Фамилия (обязательное поле);" & vbCrLf &
        "2) Имя (обязательное поле);" & vbCrLf &
        "3) Отчество;" & vbCrLf &
        "4) Вид документа;" & vbCrLf &
        "5) Дата выдачи документа;" & vbCrLf &
        "6) Кем выдан документ;" & vbCrLf &
        "7) Код подразделения;" & vbCrLf &
        "8) Номер документа;" & vbCrLf &
        "9) Серия документа;" & vbCrLf &
        "10) Должность;" & vbCrLf &
        "11) Адрес по прописке;" & vbCrLf &
        "12) Дата ознакомления с приказом об увольнении;" & vbCrLf &
        "13) Дата приказа об увольнении;"

    Public Sub New(ByVal deptorId As Guid, ByVal manProcId As Guid)
        Me.New()
        m_State = New WorkerState(Me)
        m_State.DeptorID = deptorId
        m_State.ManProcID = manProcId
        ' Records whether the current user is tied to this debtor, as decided by UserProcedureBO.
        m_State.IsUserDeptor = UserProcedureBO.CheckUserDeptor(WorkspaceState.CurrentUser.Id, deptorId)
        ' In the enterprise build, the controller gets the project group for this procedure. If
        ' that lookup throws for any reason, the form falls back to the plain controller instead
        ' of failing to open.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            Try
                m_Controller = New WorkerController(Me, GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId))
            Catch ex As Exception
                m_Controller = New WorkerController(Me)
            End Try
        Else
            m_Controller = New WorkerController(Me)
        End If
        ' The debtor dataset is kept in a field because btnOk_Click later writes the dismissal
        ' date into its first row and saves it.
        m_deptorDs = DeptorBO.GetById(deptorId)
        pbImportHasError.Image = IconList.GetImage("excel_error_icon.png")
        pbImportOk.Image = IconList.GetImage("excel_ok_icon.png")
        ' The date is read only when a debtor row exists and its date_dismissal_workers is not
        ' null. Otherwise DismissalDateText stays Nothing and the text box starts empty.
        If m_deptorDs.Deptor.Count > 0 AndAlso Not m_deptorDs.Deptor(0).Isdate_dismissal_workersNull() Then
            DismissalDateText = CStr(m_deptorDs.Deptor(0).date_dismissal_workers)
        End If
    End Sub

#Region "View properties"

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return m_Controller
        End Get
        Set(ByVal Value As IController)
            m_Controller = DirectCast(Value, WorkerController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return m_State
        End Get
        Set(ByVal Value As IState)
            m_State = DirectCast(Value, WorkerState)
        End Set
    End Property

    ''' <summary>
    ''' Builds the column layout only when the user has no saved layout, or a saved one with no
    ''' columns. A saved layout is used exactly as stored.
    ''' </summary>
    Private Sub LoadWorkerSettings()
        WorkerGridSettings = UserSettings.Instance.GetGridSettings("GridWorker", "", "")
        If WorkerGridSettings Is Nothing Then WorkerGridSettings = New GridSettings("GridWorker", "", "", True)
        If WorkerGridSettings.Columns.Count = 0 Then

            ' Boolean import-status column, 24 pixels wide to fit the 24x24 icon drawn by
            ' ExcelStatusCellViewer.
            GridHelper.MakeBooleanColumn(WorkerGridSettings, ColumnName, String.Empty, 24, True, True)
            GridHelper.MakeColumn(WorkerGridSettings, "lastname", "Фамилия", 100, True)
            GridHelper.MakeColumn(WorkerGridSettings, "firstname", "Имя", 100, True)
            GridHelper.MakeColumn(WorkerGridSettings, "middlename", "Отчество", 120, True)
            GridHelper.MakeColumn(WorkerGridSettings, "position", "Должность", 90, True)
            GridHelper.MakeDateColumn(WorkerGridSettings, "date_notification", "Ознакомление с приказом", 90, True)
            GridHelper.MakeDateColumn(WorkerGridSettings, "order_date", "Дата приказа", 90, True)
            GridHelper.MakeColumn(WorkerGridSettings, "procedurename", "Процедура", 70, True)
            GridHelper.MakeBooleanColumn(WorkerGridSettings, "fired", "Уволен", 70, False, True)
            GridHelper.MakeBooleanColumn(WorkerGridSettings, "is_member_assembly", "Участник собрания", 120, False, True)
            ' Zero-width worker_id column. SelectRow and GetWorkerRow look up rows by this cell
            ' key, so it must exist even though the user does not see it.
            GridHelper.MakeColumn(WorkerGridSettings, "worker_id", "Индекс работника", 0, True, False)

            ' Default order is by last name. SortIndex 0 makes it the primary sort key.
            WorkerGridSettings.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending

            WorkerGridSettings.GetColumnSettings("lastname").SortIndex = 0

        End If
    End Sub

#End Region
    ''' <summary>
    '''     В этом событии выполняются не все действия, которые необходимо выполнять при первом отображении формы.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Sets a shared flag on WorkerController before any data is loaded.
        WorkerController.IsLockData = True

        ' Grid settings must be loaded here first, because onRefreshData passes WorkerGridSettings
        ' to DataLoad and AddSearchControl reads its visible columns.
        AddMenuItems()

        onRefreshData()

        ' Selects the row of the state's current worker, if it is in the freshly loaded grid.
        SelectRow()

        '   добавляю изображения на кнопки
        ToolBarHelper.SetUpToolBar(toolBarWorker, m_Controller.ToolBarActions, Me, (New IconList()).GetType())
        ' Updates the toolbar buttons' enabled and checked states against this form right after
        ' the toolbar is built.
        ToolBarHelper.ChangeEnabledAndChecket(toolBarWorker, Me)

        AddSearchControl()

        AddGenerateRequestMenuItems()

        WorkerGrid.RefreshView()

        CreateGenerageRequestMenu()

        ' Ok starts disabled when the dismissal date in the text box does not pass validation.
        btnOk.Enabled = ValidateDate()
    End Sub

    ''' <summary>
    ''' Generate documents
    ''' </summary>
    Private Sub CreateGenerageRequestMenu()
        ' The Generate request menu is shown only for the four newer procedure types listed below.
        ' For any other procedure_id it is hidden.
        Dim proc = ManagerProcedureBO.GetByManProcId(m_State.ManProcID)
        ' With no procedure row or a null procedure_id the menu keeps its designer visibility.
        If proc.ManagerProcedure.Count > 0 AndAlso Not proc.ManagerProcedure(0).Isprocedure_idNull Then
            Dim procId = proc.ManagerProcedure(0).procedure_id
            Dim defaultTypes = {
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew),
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew),
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)}
            menuGenerateRequest.Visible = defaultTypes.Contains(procId)
        End If
    End Sub

    Private Sub AddSearchControl()
        m_sc = New SearchControl()
        searchToolBar.Items.Add(m_sc)

        ' добавление колонок для поиска по таблице
        Dim alColumns As ArrayList = WorkerGridSettings.GetVisibleColumns()
        ' Search choices follow the visible columns in their settings order, with the same titles
        ' the user sees in the grid header.
        For Each col As ColumnSettings In alColumns
            ' не добавляем столбец "для импорта"
            If col.Name <> ColumnName Then m_sc.AddItem(col.Title, col.Name)
        Next

        ResizeSearchControl()

        ' Searching runs again on every keystroke and whenever the user picks a different column.
        AddHandler m_sc.VirtualTextBox.TextChanged, AddressOf OnSearchTextChanged
        AddHandler m_sc.SelectItemEvent, AddressOf OnSelectItem
        AddHandler searchToolBar.Resize, AddressOf OnSearchToolBarResize
        ' подсчёт работников
        m_lt = New Xceed.SmartUI.Controls.ToolBar.LabelTool()
        toolBarWorker.Items.Add(m_lt)
    End Sub

    Private Sub OnSearchTextChanged(sender As Object, e As EventArgs)
        ApplySearchFilter()
    End Sub

    Private Sub OnSelectItem()
        ApplySearchFilter()
    End Sub


    Public Sub OnSearchToolBarResize(sender As Object, e As EventArgs)
        ResizeSearchControl()
    End Sub

    ''' <summary>
    ''' Clears search highlighting by painting every data row with the window background.
    ''' </summary>
    Public Sub ResetRowColors()
        For Each r As Xceed.Grid.DataRow In WorkerGrid.Grid.DataRows

            r.BackColor = SystemColors.Window
        Next
    End Sub

    ''' <summary>
    ''' Highlights the rows whose chosen column contains the search text. Matching is on upper-cased
    ''' text, so it ignores case: typing " ива " becomes "ИВА" and matches a last name shown as
    ''' "Иванов". Nothing is highlighted when the search is off, the text is blank, or no column is
    ''' chosen (index -1).
    ''' </summary>
    Public Sub ApplySearchFilter()
        ResetRowColors()
        Dim strForSearch As String = m_sc.VirtualTextBox.Text.Trim().ToUpper()
        If m_sc.IsSearch AndAlso strForSearch <> String.Empty AndAlso m_sc.SelectItemIndex <> -1 Then
            ' создаём массив
            Dim alSearch As New ArrayList
            For Each r As Xceed.Grid.DataRow In WorkerGrid.Grid.DataRows
                Dim cellReg As Cell = r.Cells(m_sc.SelectItemName)

                Dim stringCellVal As String
                ' Boolean cells are compared as "ДА" or "НЕТ", so typing "да" finds rows where the
                ' flag is set. Other cells are compared by their displayed text, so dates match
                ' their formatted form.
                If TypeOf cellReg.Value Is Boolean Then

                    stringCellVal = If(CBool(cellReg.Value), "ДА", "НЕТ")
                Else

                    stringCellVal = cellReg.GetTextToPaint().ToUpper()
                End If
                If stringCellVal.IndexOf(strForSearch) <> -1 Then
                    ' нашли ...
                    r.BackColor = SystemColors.Highlight
                    alSearch.Add(r)
                End If
            Next

            ' Restores the selection to the current worker after the rows have been recolored.
            SelectRow()
        End If
    End Sub

    ''' <summary>
    ''' Fits the search box to the toolbar width minus a 35-pixel margin, but never below its
    ''' minimum. For example, a 300-pixel toolbar gives 265; if the toolbar shrinks so the result is
    ''' below MinWidth, MinWidth is used.
    ''' </summary>
    Public Sub ResizeSearchControl()
        If searchToolBar Is Nothing OrElse m_sc Is Nothing Then Return
        Dim iNewWidth As Integer = searchToolBar.Width - 35
        If iNewWidth < m_sc.MinWidth Then
            m_sc.SetWidth(m_sc.MinWidth)
        Else
            m_sc.SetWidth(iNewWidth)
        End If
    End Sub

    ''' <summary>
    ''' Selects and scrolls to the first row whose hidden worker_id equals CurrentWorkerID,
    ''' replacing any earlier selection. If no row matches, the existing selection is left as it is.
    ''' </summary>
    Private Sub SelectRow()
        For Each r As Xceed.Grid.DataRow In WorkerGrid.Grid.DataRows
            Dim WorkerID As Object = r.Cells("worker_id").Value
            ' DirectCast assumes every grid row holds a Guid in worker_id. Pasted rows get theirs
            ' from the new dataset row in InsertRow.
            If DirectCast(WorkerID, Guid) = m_State.CurrentWorkerID Then
                ' нашли - выделяем строку  
                WorkerGrid.Grid.SelectedRows.Clear()
                WorkerGrid.Grid.SelectedRows.Add(r)
                WorkerGrid.Grid.CurrentRow = r
                r.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    Private Sub AddMenuItems()
        ' The selection handlers and the multi-row selection mode are attached while the grid is
        ' in loading mode, before any data is bound.
        WorkerGrid.StartLoading()
        AddHandler WorkerGrid.Grid.CurrentRowChanged, AddressOf currentWorkerChanged
        AddHandler WorkerGrid.Grid.SelectedRowsChanged, AddressOf selectedWorkersChanged
        WorkerGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended

        LoadWorkerSettings()

        WorkerGrid.EndLoading()
    End Sub

    ''' <summary>
    ''' Reloads m_ds and rebinds the grid. The argument chooses the rows: Guid.Empty (also the
    ''' default Nothing) loads all of the debtor's workers, WorkerController.g_fired loads fired
    ''' workers, and any other id loads workers fired in that procedure of the debtor. If that
    ''' procedure is not found, all of the debtor's workers are loaded.
    ''' </summary>
    Public Sub onRefreshData(Optional ByVal p_procedureId As Guid = Nothing)

        ' Stores the chosen filter on the controller in a shared property.
        WorkerController.DeptorProcedure = p_procedureId

        If p_procedureId = Guid.Empty Then
            m_ds = WorkerBO.GetByDeptorId(m_State.DeptorID)
        ElseIf p_procedureId = WorkerController.g_fired Then
            'если просмотр уволенных работников
            m_ds = WorkerBO.GetFiredWorkerByDeptorId(m_State.DeptorID)
        Else
            Dim procDs As ManagerProcedureDS = ManagerProcedureBO.GetByDeptorProcId(m_State.DeptorID, p_procedureId)
            If procDs.ManagerProcedure.Count > 0 Then
                m_ds = WorkerBO.GetFiredWorkersInProcedure(m_State.DeptorID, procDs.ManagerProcedure(0))
            Else
                m_ds = WorkerBO.GetByDeptorId(m_State.DeptorID)
            End If
        End If

        WorkerGrid.DataLoad(WorkerGridSettings, Me.Controller, m_ds.Worker, False)
        txtDismissalDate.Text = DismissalDateText

        ' Gives the import column its icon-drawing viewer again after each load.
        WorkerGrid.Grid.Columns(ColumnName).CellViewer = New ExcelStatusCellViewer()

        ' заполняем импортированными данными
        If PendingImports.Count > 0 Then
            ProcessDatabaseExcelRows()
        End If

        RefreshImportPanels()
        ' Asks the controller to run its "Resize" command after the data and panels change.
        Controller.DoCommand("Resize")
    End Sub

    ''' <summary>
    ''' Обновляем ID работника для работников, импортированных из буфера обмена
    ''' </summary>
    Private Sub ProcessDatabaseExcelRows()
        ' Each pending worker gets a fresh row in the new dataset, and its ID is updated to that
        ' row's worker_id so later lookups point at the current row.
        For Each workerInfo As ClipboardDebtorWorker In PendingImports
            workerInfo.ID = InsertRow(workerInfo)
        Next
    End Sub

    ''' <summary>
    ''' The ok panel is shown while any import is pending. The error panel is shown only if at least
    ''' one pending import has HasError. The grid is then repainted so the status icons follow.
    ''' </summary>
    Public Sub RefreshImportPanels()
        pnlImportOk.Visible = PendingImports.Any()

        Dim hasError As Boolean = False
        For Each workerInfo As ClipboardDebtorWorker In PendingImports
            If workerInfo.HasError Then
                hasError = True
                Exit For
            End If
        Next
        pnlImportHasError.Visible = hasError

        WorkerGrid.RefreshView()
        SelectRow()
    End Sub

    Private Sub currentWorkerChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' CurrentRow can be a non-data row or nothing at all. In either case the cast yields
        ' Nothing and the state's current worker is cleared.
        Dim row As Xceed.Grid.DataRow = CType(WorkerGrid.Grid.CurrentRow, Xceed.Grid.DataRow)

        If row Is Nothing Then
            m_State.CurrentWorker = Nothing
            Return
        End If

        ' The table row is found by the grid row's worker_id, so grid sorting does not matter.
        Dim dRow As WorkerDS.WorkerRow = GetWorkerRow(m_ds.Worker, row)
        m_State.CurrentWorker = dRow

    End Sub

    ''' <summary>
    ''' Rebuilds the state's selection list on every selection change. It is skipped while the grid
    ''' has no data source yet.
    ''' </summary>
    Private Sub selectedWorkersChanged(ByVal sender As Object, ByVal e As EventArgs)

        If WorkerGrid.Grid.DataSource IsNot Nothing Then

            Dim arrRow As New ArrayList

            For Each row As Xceed.Grid.DataRow In WorkerGrid.Grid.SelectedRows

                ' As in currentWorkerChanged, the table row is found by the grid row's
                ' worker_id. SelectedRows holds DataRow objects that btnRegClaim_Click casts
                ' to WorkerRow.
                arrRow.Add(GetWorkerRow(CType(WorkerGrid.Grid.DataSource, DataTable), row))
            Next

            m_State.SelectedRows = arrRow

        End If


    End Sub

    ''' <summary>
    ''' Shared so the nested cell viewer can use it without a form instance. It scans the table for
    ''' the row whose worker_id equals the grid cell's Guid and returns Nothing when none matches.
    ''' The scan is linear in the row count.
    ''' </summary>
    Private Shared Function GetWorkerRow(ByVal table As DataTable, ByVal gridRow As Xceed.Grid.DataRow) As WorkerDS.WorkerRow
        Dim id As Guid = DirectCast(gridRow.Cells("worker_id").Value, Guid)
        Return table.Rows.Cast(Of WorkerDS.WorkerRow)().FirstOrDefault(Function(r) r.worker_id = id)
    End Function

    ''' <summary>
    ''' Parses pasted text into workers, adds the new ones to the grid and to PendingImports, and
    ''' reports counts in a message box. Nothing is written to the database here. Blank or
    ''' whitespace-only text only shows the column instructions.
    ''' </summary>
    Public Sub ImportFromClipboard(clipboardText As String)
        '  После вставки данных из табличного процессора в буфер обмена, в переменной clipboardText, будет хранится текст.
        '  Каждая строка отделяется от остальных с помощью символа "\n", а каждая ячейка от соседней с помощью символа "\t"
        '  Например:
        '       Таблица - "строка 1 столбец 1 - (tab) строка 1 столбец 2 - (new line) строка 2 столбец 1 - (tab) строка 2 столбец 2 - (new line) ..."
        '       Текст в буфере обмена для примера выше - "строка 1 столбец 1 - \t строка 1 столбец 2 - \n строка 2 столбец 1 - \t строка 2 столбец 2 - \n ..."
        '  Есть вероятность, что из таблицы с ячейками со сложным форматированием (например: перенос строк) будет очень сложно распознать данные.

        If (String.IsNullOrEmpty(clipboardText.Trim())) Then

            MessageBox.Show("Буфер обмена не содержит каких-либо данных." & vbNewLine _
                            & "Пожалуйста, скопируйте в буфер обмена данные для импорта и повторите попытку." & vbNewLine & vbNewLine _
                            & "Для импорта данных работников должника табличные данные должны быть разбиты на колонки: " & m_importInstructionWorkers)

            Exit Sub

        End If

        ' проверяем буфер обмена и либо очищаем ячейки, либо...
        Dim InfoTexts As New List(Of ClipboardDebtorWorker)

        ' Row count before this paste. The summary message reports it as "before" and adds
        ' addedCount to it for "after".
        Dim prevWorkersCount As Integer = WorkerGrid.Grid.DataRows.Count

        ' Split only on carriage return. With Windows line breaks, every line after the first
        ' therefore starts with a line feed, which the blank-line test below strips before
        ' checking.
        Dim lines As String() = clipboardText.Split(ControlChars.Cr)
        '  Если строка всего одна, то это ОДНА строка - "строка 1 столбец 1 - \t строка 1 столбец 2".
        If lines.Count = 1 Then
            ClipboardDebtorWorker.CreateFromLine(lines(0))
        End If
        '  Если строк много (т.е. используется символ "\n"), то последующие проверки ниже точно пройдут.

        Dim processedOrEmpty As Integer
        Dim duplicate As Integer
        Dim hasError As Integer

        ' Each line ends up in exactly one bucket: empty or unparsed (processedOrEmpty), duplicate
        ' (duplicate), or added to InfoTexts. hasError counts added lines that parsed with errors.
        For Each line As String In lines
            '  Не надо добавлять пустые строки, которые содержат только "\n" (такие строки могут содержать "\t" или " " - но без надписей типа "Данные отсутствуют").
            If (line.Replace(vbLf, "").Replace(vbTab, "").Trim() = String.Empty) Then
                processedOrEmpty += 1
                Continue For
            End If

            ' Проверка на корректность данных.
            Dim worker As ClipboardDebtorWorker = ClipboardDebtorWorker.CreateFromLine(line)

            ' Пропускаем строки, для которых не удалось распознать данные.
            If worker Is Nothing Then
                processedOrEmpty += 1
                Continue For
            End If

            ' Пропускаем уже импортированные строки
            If PendingImports.Any(Function(item) item.ToString() = worker.ToString()) Then
                duplicate += 1
                Continue For
            End If

            ' Пропускаем дубликаты
            If InfoTexts.Any(Function(item) item.ToString() = worker.ToString()) Then
                duplicate += 1
                Continue For
            End If

            ' Пропускаем работников, которые уже есть в списке
            If m_ds.Worker.Any(Function(row) String.Format("{0} {1} {2}", row.lastname, row.firstname, row.middlename).Trim() = worker.ToString()) Then
                duplicate += 1
                Continue For
            End If

            InfoTexts.Add(worker)
            If worker.HasError Then
                hasError += 1
            End If
        Next

        ' Only new, non-duplicate workers become rows in m_ds and enter PendingImports. Rows with
        ' errors are added too, flagged through HasError.
        For Each group As ClipboardDebtorWorker In InfoTexts
            group.ID = InsertRow(group)
            PendingImports.Add(group)
        Next

        ' Worked example: "A\tB\r\nC\tD\r\n" splits into three pieces, the last being just "\n".
        ' That piece counts as empty, so iProcessedLinesCount = 3 - 1 = 2 and processedOrEmpty = 1
        ' - 1 = 0. If every piece is empty or unparsable, the two values stay equal and the
        ' failure message is shown.
        Dim iProcessedLinesCount As Integer = lines.Count - 1
        processedOrEmpty -= 1
        ' Пользователь начинает выделять с заголовка. И после выделения в буфер обмена переносятся данные всего листа,
        ' в том числе и заголовки колонок. В этом случае количество обработанных строке из Excel ровно на единицу больше
        ' реальных данных. В связи с этим, пытаемся вычесть эту единицу для всех нормальных таблиц и дурачков.
        If (iProcessedLinesCount = processedOrEmpty) Then 'нет ни одного НОРМАЛЬНОГО ФИО
            MessageBox.Show("Не удалось проанализировать и импортировать данные из буфера обмена." & vbNewLine _
                            + "Пожалуйста , скопируйте в буфер обмена данные в табличном виде" & vbNewLine _
                            + "для импорта и повторите попытку." & vbNewLine & vbNewLine + m_importInstructionWorkers)
        Else
            ' addedCount comes from line counts, not from InfoTexts.Count. Lines already pending or
            ' already in the list are counted as duplicates and subtracted.
            Dim addedCount As Integer = iProcessedLinesCount - duplicate - processedOrEmpty
            Dim totalCount = prevWorkersCount + addedCount

            Dim strMsg As New System.Text.StringBuilder()
            strMsg.AppendFormat("Обработана таблица из буфера обмена: {0}{0}", vbNewLine)
            ' Each GetWordEnding call gets the count and three suffixes, so the Russian nouns and
            ' verbs in the summary agree with the number shown.
            strMsg.AppendFormat("- {0} строк{1} таблицы из буфера обработан{2} как строк{3} с данными{4}{4}",
                                iProcessedLinesCount,
                                GetWordEnding(iProcessedLinesCount, "а", "и", ""),
                                GetWordEnding(iProcessedLinesCount, "а", "ы", "о"),
                                GetWordEnding(iProcessedLinesCount, "а", "и", "и"),
                                vbNewLine)
            If processedOrEmpty > 0 Then
                strMsg.AppendFormat("- {0} строк{1} таблицы из буфера не удалось распознать {2}{2}",
                                    processedOrEmpty,
                                    GetWordEnding(processedOrEmpty, "у", "и", ""),
                                    vbNewLine)
            End If
            If duplicate > 0 Then
                strMsg.AppendFormat("- {0} строк{2} таблицы из буфера определен{3} как дубликат{4} {1}{1}",
                                    duplicate,
                                    vbNewLine,
                                    GetWordEnding(duplicate, "а", "и", ""),
                                    GetWordEnding(duplicate, "а", "ы", "о"),
                                    GetWordEnding(duplicate, "", "ы", "ы"))
            End If

            strMsg.AppendFormat("- {0} строк{1} добавлен{2} в список",
                                addedCount,
                                GetWordEnding(addedCount, "а", "и", ""),
                                GetWordEnding(addedCount, "а", "ы", "о"))

            strMsg.AppendFormat("{0}{1}до добавления в списке был{2} {3} работник{4},",
                                vbNewLine, vbTab,
                                GetWordEnding(prevWorkersCount, "", "о", "о"),
                                prevWorkersCount,
                                GetWordEnding(prevWorkersCount, "", "а", "ов"))
            strMsg.AppendFormat("{0}{1}после добавления стало {2}{0}{0}",
                                vbNewLine, vbTab, totalCount)

            If hasError > 0 Then
                strMsg.AppendFormat("- {0} строк{1} из добавленных требу{2} проверки", hasError,
                                    GetWordEnding(hasError, "а", "и", ""),
                                    GetWordEnding(hasError, "ет", "ют", "ют"))
                strMsg.AppendFormat("{0}{1}Внимание! Поля с некорректными данными будут очищены при сохранении.", vbNewLine, vbTab)
            End If

            ' A usage statistic is sent only after a paste that yields at least one recognized
            ' row, and only for the competitive-proceedings and absent-debtor procedure types, old
            ' or new.
            If m_State IsNot Nothing AndAlso m_State.ManProcID <> Guid.Empty Then
                Dim procDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(m_State.ManProcID)
                If procDs.ManagerProcedure.Count > 0 Then
                    Dim managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow = procDs.ManagerProcedure(0)
                    If New Guid() {DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings),
                                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew),
                                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor),
                                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)}.Contains(managerProcedureRow.procedure_id) Then
                        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.WorkersImport, Nothing)
                    End If
                End If
            End If

            MessageBox.Show(strMsg.ToString())
        End If

        ' Caption and width are reset after any paste that gets past the empty-clipboard check,
        ' whether or not it succeeds.
        btnPastWorkerExcel.Text = "Вставить из буфера обмена"
        btnPastWorkerExcel.Width = 178
    End Sub
    ''' <summary>
    ''' Проверяется валидность каждой строки работника волучаются все значения, строка добавляется в таблицу работников, возвращается id вставленного работникаж
    ''' </summary>
    ''' <param name="info">Строки для проверки </param>
    ''' <returns>id строки</returns>
    Private Function InsertRow(ByVal info As ClipboardDebtorWorker) As Guid

        ' Adds an unsaved worker row for the debtor to m_ds and returns its worker_id. That id
        ' links the PendingImports entry to the grid row and to the status icon.
        Dim newRow As WorkerDS.WorkerRow = WorkerBO.NewWorkerRow(m_ds)

        DBCommon.SetDbValue(newRow, "lastname", info.LastName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newRow, "firstname", info.FirstName, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newRow, "middlename", info.MiddleName, DBCommon.DBTypeEnum.String)
        ' Date.MinValue marks a missing date and is passed as an empty string. Any other date goes
        ' in as its text form.
        DBCommon.SetDbValue(newRow, "date_notification",
                            CStr(IIf(info.DateNotification = Date.MinValue, String.Empty, info.DateNotification)),
                            DBCommon.DBTypeEnum.Date)

        DBCommon.SetDbValue(newRow, "order_date", CStr(IIf(info.OrderDate = Date.MinValue, String.Empty, info.OrderDate)), DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(newRow, "fired", CStr(info.IsFired), DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(newRow, "position", info.Position, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(newRow, "deptor_id", Util.FormatGuid(m_State.DeptorID), DBCommon.DBTypeEnum.Guid)
        ' _has_error and _import are row flags: ExcelStatusCellViewer uses them to pick the icon,
        ' and btnRegClaim_Click refuses rows with _import set.
        DBCommon.SetDbValue(newRow, "_has_error", CStr(info.HasError), DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(newRow, "is_member_assembly", CStr(info.IsAssemblyMember), DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(newRow, "_import", CStr(True), DBCommon.DBTypeEnum.Boolean)

        m_ds.Worker.AddWorkerRow(newRow)
        Return newRow.worker_id
    End Function

    ''' <summary>
    ''' Сохранение импортированных работников
    ''' </summary>
    Private Sub SaveManagerGroups()

        ' Passes all pending workers to the controller for saving, then empties the list. The grid
        ' is not reloaded here, so callers that need fresh rows call onRefreshData themselves.
        m_Controller.SaveImportedWorkers(PendingImports)

        PendingImports.Clear()
    End Sub

    Private Sub FormWorker_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' обычная/специальная вставка 
        If (e.KeyCode = Keys.V And (e.Modifiers And Keys.Control) > 0) _
            Or (e.KeyCode = Keys.Insert And (e.Modifiers And Keys.Shift) > 0) Then
            Dim pastSpecial As New ImportMessageForm(True)
            pastSpecial.ShowDialog()
            If pastSpecial.ImportConfirmed = True Then
                pastSpecial.ImportConfirmed = False
                Dim str As String = My.Computer.Clipboard.GetText()
                ImportFromClipboard(str)
                RefreshImportPanels()
            End If
        End If
        ' Ctrl+S saves only when imports are pending and the user confirms. It then reloads so
        ' saved rows come back from the database without the import flag.
        If (e.KeyCode = Keys.S And (e.Modifiers And Keys.Control) > 0) Then
            If PendingImports.Any _
            AndAlso MessageBox.Show("Сохранить данные из таблицы?", "Form Closing", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                SaveManagerGroups()
                PendingImports.Clear()
                onRefreshData()
            End If
        End If

        ' Ctrl+A selects every data row, which in turn updates the state's selection through
        ' selectedWorkersChanged.
        If (e.Control AndAlso e.KeyCode = Keys.A) Then
            WorkerGrid.Grid.SelectedRows.Clear()
            For Each row As Xceed.Grid.DataRow In WorkerGrid.Grid.DataRows
                WorkerGrid.Grid.SelectedRows.Add(row)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closing the form drops unsaved imports without asking. Only the Cancel button offers to save
    ''' them.
    ''' </summary>
    Private Sub FormWorker_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If PendingImports.Count <> 0 Then
            PendingImports.Clear()
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' Writes the validated date into the first debtor row and saves it. This relies on the
        ' debtor row loaded in the constructor being present.
        DBCommon.SetDbValue(m_deptorDs.Deptor(0), "date_dismissal_workers", CStr(txtDismissalDate.ValidateText()), DBCommon.DBTypeEnum.Date)
        DeptorBO.Update(m_deptorDs, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        DismissalDateText = CStr(txtDismissalDate.ValidateText())
        ' After the date is saved, any pending imports are saved as well.
        SaveManagerGroups()
    End Sub

    ''' <summary>
    ''' Keeps DismissalDateText in step with the box on each edit, so a later onRefreshData puts the
    ''' same text back. Ok is enabled only while the date validates.
    ''' </summary>
    Private Sub txtDismissalDate_TextChanged(sender As Object, e As EventArgs) Handles txtDismissalDate.TextChanged
        DismissalDateText = CStr(txtDismissalDate.ValidateText())
        btnOk.Enabled = ValidateDate()
    End Sub

    ''' <summary>
    '''     Проверяет правильность введённых данных.
    ''' </summary>
    ''' <returns>Возвращает <c>True</c>, если данные корректны, иначе <c>False</c>.</returns>
    Private Function ValidateDate() As Boolean
        ' проверка данных на форме, текст ошибки будет отображён в tooltip
        Dim context = New OBVEVO.Common.Validation.ValidationContext(tipValidation)
        ' The context collects the result for the date box, and any error text is shown on the
        ' form's tooltip.
        context.ValidateDate(txtDismissalDate, True)
        Return context.Validated
    End Function

    ''' <summary>
    ''' Импортируем работников из буфера обмена (Microsoft Excel, Microsoft Word или другого табличного процессора)
    ''' </summary>
    Private Sub btnPastWorkerExcel_Click(ByVal sender As Object, e As EventArgs) Handles btnPastWorkerExcel.Click
        Dim pastSpecial As New ImportMessageForm(True)
        pastSpecial.ShowDialog()
        If pastSpecial.ImportConfirmed = True Then
            pastSpecial.ImportConfirmed = False
            Dim str As String = My.Computer.Clipboard.GetText()
            ImportFromClipboard(str)
            RefreshImportPanels()
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' созраняем данные
        If PendingImports.Count <> 0 Then
            If MessageBox.Show("У вас есть не сохраненные данные из таблицы. Сохранить их?", "Сохранение данных перед закрытием", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                SaveManagerGroups()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both menu entries are sent to the controller as named commands. See
    ''' ShowWorkerFiredNotificationForm and ShowWorkerDismaissalOrderForm.
    ''' </summary>
    Private Sub AddGenerateRequestMenuItems()
        menuGenerateRequest.Menu.Items.Add("Уведомление об увольнении", Nothing, AddressOf ShowWorkerFiredNotificationForm)
        menuGenerateRequest.Menu.Items.Add("Приказ о расторжении трудового договора", Nothing, AddressOf ShowWorkerDismaissalOrderForm)
    End Sub


    ''' <summary>
    ''' Checks, in this order, that the grid has rows, that exactly one worker is selected, that the
    ''' worker is saved, and that the procedure exists. Only then does it open the registration
    ''' wizard, chosen by procedure type and by whether the debtor is a builder.
    ''' </summary>
    Private Sub btnRegClaim_Click(sender As Object, e As EventArgs) Handles btnRegClaim.Click
        If WorkerGrid.Grid.DataRows.Count = 0 Then
            Alert.Warning(Me, "Для регистрации требования необходимо зарегистрировать работника")
            Return
        End If

        If m_State.SelectedRows.Count <> 1 Then
            Alert.Warning(Me, "Выберите одного работника из списка и нажмите кнопку повторно")
            Return
        End If

        ' SelectedRows holds WorkerRow objects placed there by selectedWorkersChanged.
        Dim worker = DirectCast(m_State.SelectedRows(0), WorkerDS.WorkerRow)
        'Проверка на не импортирован из Excel
        If worker._import Then
            Alert.Warning(Me, "Для регистрации требования необходимо сохранить импортированного работника")
            Return
        End If

        'Проверка на только активированные процедуры
        Dim manProcDs = ManagerProcedureBO.GetByManProcId(m_State.ManProcID)
        Dim mngProc = manProcDs.ManagerProcedure.FirstOrDefault()

        If mngProc Is Nothing Then
            Alert.Warning(Me, "Процедура не найдена!")
            Return
        End If

        Dim assistant = RegisterWorkerClaimForm.CreateByProcedure(DBCommon.GetProcedureType(mngProc.procedure_id, Nothing),
                                                                  DeptorBO.IsBuilder(mngProc.deptor_id, Nothing))
        If assistant.ShowDialog(Me) = DialogResult.OK Then
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormWorkerRegisterClaim, Nothing)
            Dim vm = assistant.ViewModel

            ' The queue used by the claim forms below comes from the current-claim choice when
            ' IsCurrentClaim is set, otherwise from the registry-claim choice.
            Dim selected = If(vm.IsCurrentClaim, vm.SelectedQueueCurrentClaim, vm.SelectedQueueRegistryClaim)

            If vm.IsCurrentClaim Then
                ' Текущее требование, открываем для ввода страницу задолженностей
                Dim debt = New ClaimEditForm(
                                       m_State.ManProcID,
                                        selected.Queue,
                                        worker.contact_id,
                                        "Заработная плата"
                                        )
                debt.ShowDialog(Me)
            End If

            If vm.IsRegistryClaim Then
                ' Registry claim form, given the chosen queue and part, the worker's contact, and
                ' fixed Russian texts for a wage debt backed by an employment contract.
                Dim debt = New CreditorClaimForm(
                                       m_State.ManProcID,
                                        selected.Queue,
                                        selected.Part,
                                        False,
                                        worker.contact_id,
                                        Guid.Empty,
                                        True,
                                        String.Empty,
                                        "Решение арбитражного управляющего",
                                        String.Empty,
                                        "Трудовой договор",
                                        "",
                                        "Задолженность по заработной плате",
                                        ""
                                        )
                debt.ShowDialog(Me)
            End If
        End If
    End Sub

    Private Sub ShowWorkerFiredNotificationForm(sender As Object, e As EventArgs)
        Controller.DoCommand("ShowWorkerFiredNotificationForm")
    End Sub
    Private Sub ShowWorkerDismaissalOrderForm(sender As Object, e As EventArgs)
        Controller.DoCommand("ShowWorkerDismaissalOrderForm")
    End Sub

    ''' <summary>
    ''' Draws the import-status icon in the "_import" column. An error icon is shown for rows with
    ''' _has_error, an ok icon for other imported rows. A new viewer is created on each
    ''' onRefreshData.
    ''' </summary>
    Private NotInheritable Class ExcelStatusCellViewer
        Implements ICellViewer

        Private m_excelErrorImg As Image
        Private m_excelOkImg As Image

        Public Sub New()
        End Sub

        Private ReadOnly Property ExcelErrorImg As Image
            Get
                ' The image is loaded from IconList the first time it is needed and reused by this
                ' viewer after that.
                If m_excelErrorImg Is Nothing Then
                    m_excelErrorImg = IconList.GetImage("excel_error_icon.png")
                End If
                Return m_excelErrorImg
            End Get
        End Property

        Private ReadOnly Property ExcelOkImg As Image
            Get
                If m_excelOkImg Is Nothing Then
                    m_excelOkImg = IconList.GetImage("excel_ok_icon.png")
                End If
                Return m_excelOkImg
            End Get
        End Property

        ''' <summary>
        ''' A fixed 24-pixel height and width match the icon size used in PaintCellValue.
        ''' </summary>
        Public Function GetFittedHeight(ByVal cell As Cell, ByVal mode As AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
            Return 24
        End Function

        Public Function GetFittedWidth(ByVal cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
            Return 24
        End Function

        Private Function GetStatusImage(ByVal cell As Cell) As Image
            Dim result As Image
            Dim gridRow As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
            Dim workerRow As WorkerDS.WorkerRow = GetWorkerRow(CType(cell.GridControl.DataSource, DataTable), gridRow)
            ' The error flag wins over the import flag, so a pasted row that failed checks shows
            ' the error icon.
            If workerRow._has_error Then
                result = ExcelErrorImg
            ElseIf workerRow._import Then
                result = ExcelOkImg
            Else
                result = Nothing
            End If
            Return result
        End Function

        ''' <summary>
        ''' Only Boolean cells are handled here. A True value gets a centered icon, and a False
        ''' value leaves the cell blank. Both count as painted, so the grid draws no default
        ''' content. Any other value type returns False and the grid paints the cell itself.
        ''' </summary>
        Public Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean Implements ICellViewer.PaintCellValue
            Dim painted As Boolean
            If TypeOf cell.Value Is Boolean Then
                If CBool(cell.Value) Then
                    Dim img As Bitmap = CType(GetStatusImage(cell), Bitmap)
                    ' Centering uses integer division. For example, a 30-pixel-wide cell with a
                    ' 24-pixel image starts at x = (30 - 24) \ 2 = 3. The image is then drawn at
                    ' 24x24 whatever its own size.
                    e.Graphics.DrawImage(img, (e.ClientRectangle.Width - img.Width) \ 2, (e.ClientRectangle.Height - img.Height) \ 2, 24, 24)
                End If
                painted = True
            Else
                painted = False
            End If
            Return painted
        End Function
    End Class

End Class
End Namespace
