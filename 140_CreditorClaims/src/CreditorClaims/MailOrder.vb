' Shows the order-type mail records of the selected procedure in a grid and runs the add, edit,
' delete and print commands on them. MailOrderGrid defines the columns, takes its controller from
' the shared MailOrderController instance, and takes its data from a new MailOrderState. The state
' loads rows lazily through MailOrderBO.GetByFilter using the current filter, and keeps them until
' ClearDataSource empties the cache. The controller makes its listed commands depend on a selected
' procedure and, in enterprise mode, checks a permission before creating, deleting or printing.
' Edits and deletions end with a Refresh command so the grid reloads.
Imports System.IO
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Common.Interfaces.Documents
Imports OBVEVO.Data.FO
Imports OBVEVO.Data
Imports GARTARO.Documents
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports GARTARO.Filters.Core
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.Words
Imports OBVEVO.Common.CS.UI.Instruction
Imports OBVEVO.Reports.BO
Imports log4net
Imports GARTARO.Data.CS.AttachedFile

Namespace CreditorClaims
Public Class MailOrderGrid
    Inherits ExtGridControl

    ''' <summary>
    ''' Default layout shared by every grid of this type. The date column carries an ascending sort
    ''' direction, and has_pinned_file is a Boolean column that LoadInterface later gives a
    ''' file-cell viewer.
    ''' </summary>
    Private Shared MyDefaultColumns() As ColumnInfo = { _
            New ColumnInfo("document_name", "Название", 200, True, True), _
            New ColumnInfo("mail_number", "№", 50, True, True), _
            New ColumnInfo("send_date", "Дата", 100, True, True, GridColumnTypes.ShortDate, SortDirection.Ascending, 0), _
            New ColumnInfo("notes", "Заметки", 100, True, False), _
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)}

    Public Sub New()
        IsShowInstruction = True
    End Sub

    ''' <summary>
    ''' The getter ignores any assigned value and returns the shared MailOrderController instance,
    ''' so the grid follows the most recently constructed controller. The setter only passes the
    ''' value to the base class.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return MailOrderController.MailOrderControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a fresh MailOrderState bound to this grid with an empty cache, so its data
    ''' loads on the first access to DS_MailOrder.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New MailOrderState(Me)
        End Get
    End Property

    ''' <summary>
    ''' CType throws InvalidCastException if the base State holds a state of another type.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(State, MailOrderState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            ' Returning Nothing leaves the grid without default grouping.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return MyDefaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "MailOrder grid"
        End Get
    End Property

    Protected Overrides Sub OnGridLoading()
        ' Sorting on the number column uses NumericSuffixComparer instead of the grid's default
        ' comparer. The column is indexed without a Nothing check, so it must exist when the grid
        ' loads.
        ContentViewGrid.Grid.Columns("mail_number").DataComparer = New Global.Collections.NumericSuffixComparer()
    End Sub

    Public Overrides Sub LoadInterface(ByVal keepIdentification As Boolean)
        MyBase.LoadInterface(keepIdentification)
        ' The base layout may not contain has_pinned_file; the check skips the viewer in that case
        ' instead of failing.
        If Not ContentViewGrid.Grid.Columns("has_pinned_file") Is Nothing Then
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer
        End If
    End Sub

End Class

Public Class MailOrderController
    Inherits MailController

    ''' <summary>
    ''' Shared logger for failed permission checks in this controller.
    ''' </summary>
    Private Shared g_Logger As ILog = LogManager.GetLogger(GetType(MailOrderController))
    ''' <summary>
    ''' Holds the controller that the grid's Controller getter returns; it stays Nothing until one
    ''' is constructed.
    ''' </summary>
    Private Shared s_MailOrderControllerInstance As MailOrderController = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Each new controller replaces the shared instance, so the grid sees only the latest one.
        s_MailOrderControllerInstance = Me
    End Sub

    Protected Overrides ReadOnly Property FirstAction() As OBVEVO.UIBase.Action
        Get
            ' Toolbar button that fires the "NewMail" command, shows its text and is marked as the
            ' add action.
            Return New ActionToolbar("NewMail", "Новый приказ", "TAddButton.png") With _
                    {.IsAdd = True, _
                     .IsVisibleText = True}
        End Get
    End Property

    Public Shared Property MailOrderControllerInstance() As MailOrderController
        Get
            Return s_MailOrderControllerInstance
        End Get
        Set(ByVal value As MailOrderController)
            ' Assigning here changes which controller every MailOrderGrid uses.
            s_MailOrderControllerInstance = value
        End Set
    End Property

    Public Shared Sub Initialize(ByVal view As IView)
        ' The constructor already stores the new controller; this assignment stores the same
        ' object again.
        s_MailOrderControllerInstance = New MailOrderController(view)
    End Sub

    ''' <summary>
    ''' Each listed command needs a selected procedure. ShowMailProps also needs a single row,
    ''' DeleteMail and Print need a selection, and CreateMailRegistry is always off. Unlisted
    ''' commands go to the base class without the procedure check. For example, with a procedure and
    ''' two rows selected, DeleteMail is enabled but ShowMailProps is not.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Dim enabled As Boolean = AMAState.IsProcedureSelected
        Select Case command
            Case "NewMail", "FilterMail"
                enabled = enabled
            Case "ShowMailProps"
                enabled = enabled AndAlso AMAState.IsSingle
            Case "DeleteMail"
                enabled = enabled AndAlso AMAState.IsHasSelection
            Case "Print"
                enabled = enabled AndAlso AMAState.IsHasSelection
            Case "CreateMailRegistry"
                enabled = False
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
        Return enabled
    End Function

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Dim isChecked As Boolean
        isChecked = MyBase.CheckedCommand(command)
        Return isChecked
    End Function

    ''' <summary>
    ''' A disabled command is dropped without notice. An enabled one runs in the base class under a
    ''' wait cursor, and any exception is shown in an error box. Finally restores the default cursor
    ''' even when the command fails.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A new record needs the Create permission in enterprise mode and passes Guid.Empty as its id.
    ''' An edit takes mail_id from the current row, which must be a MailOrderRow.
    ''' </summary>
    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim mailId As Guid
        If isNew Then
            Try
                If Common.g_IsEnterprise AndAlso _
                        Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable _
                            (WorkspaceState.CurrentUser, AMAState.ProjectGroup, _
                                GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                g_Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try
            mailId = System.Guid.Empty
        Else
            mailId = CType(AMAState.CurrentRow, MailOrderDS.MailOrderRow).mail_id
        End If
        ' Using disposes the form after the modal dialog closes. The form receives the procedure
        ' id, the record id, the MailOrder type and the current user.
        Using dlg As MailRegistryForms.MailPropertiesForm = New MailRegistryForms.MailPropertiesForm(AMAState.ManProcId, mailId, DBCommon.MailTypeEnum.MailOrder, WorkspaceState.CurrentUser.Id, False)
            dlg.ShowDialog(AMAState.MainForm)
        End Using
        ' Refresh runs whatever the dialog result, so the grid reloads after a save or a cancel
        ' alike.
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        Try
            ' Deletion needs the Delete permission in enterprise mode. A denied or failing check
            ' ends the method before anything is removed.
            If Common.g_IsEnterprise AndAlso _
                    Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable _
                    (WorkspaceState.CurrentUser, AMAState.ProjectGroup, _
                        GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            g_Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        ' The word ending is "и" when more than one row is selected and "ь" for a single row; for
        ' example, three rows give the plural form.
        If Alert.YesNo(AMAState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(AMAState.SelectedRows.Count > 1, "и", "ь"))) Then
            ' For each selected row, the record is deleted by mail_id, then its attached-file
            ' folder is removed, then an audit entry may be written. An exception in any step
            ' stops the loop, leaves earlier rows deleted and skips the Refresh.
            For Each row As MailOrderDS.MailOrderRow In AMAState.SelectedRows
                MailOrderBO.Delete(row.mail_id)

                ' The folder path comes from the row's own procedure id, its record id and the
                ' MailOrder type.
                AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath( _
                    row.manproc_id, row.mail_id, DBCommon.MailTypeEnum.MailOrder), AMAState.MainForm)

                ' The audit entry is written only when ASaveLog is set and Launcher.Host.MaxDebtors is
                ' 0.
                If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    SaveLog(row)
                End If
            Next
            ' A single Refresh runs after all rows, and only when the user confirmed.
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' In enterprise mode the Create permission is checked, then every selected row is passed to
    ''' ReportBO.PrintMailOrderList.
    ''' </summary>
    Protected Overrides Sub DoPrint()
        Try
            If Common.g_IsEnterprise AndAlso _
                   Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable _
                   (WorkspaceState.CurrentUser, AMAState.ProjectGroup, _
                       GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            g_Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        ReportBO.PrintMailOrderList(AMAState.SelectedRows)
    End Sub

    ''' <summary>
    ''' Builds the audit text from the row: the number always, then name, date and quoted notes only
    ''' when present. For example, number "7", a name, a date and empty notes give "Приказ № 7
    ''' наименование: …, дата: …" with no notes part. The date uses the current culture's short
    ''' format.
    ''' </summary>
    Private Sub SaveLog(ByVal row As MailOrderDS.MailOrderRow)
        Dim logString As String = "Приказ № " & row.mail_number
        If Not row.Isdocument_nameNull Then
            logString = logString & " наименование: " & row.document_name
        End If
        If Not row.Issend_dateNull Then
            logString = logString & ", дата: " & row.send_date.ToShortDateString()
        End If
        ' Notes must be both non-null and non-empty; Chr(34) closes the quote opened in the
        ' literal.
        If Not row.IsnotesNull AndAlso Not String.IsNullOrEmpty(row.notes) Then
            logString = logString & ", заметки: """ & row.notes & Chr(34)
        End If
        Dim lc As New LogsController
        ' The entry is attached to the row with the current user and procedure, then saved to the
        ' database at once.
        lc.AddLogsToRow(row, "Удалена запись ", logString, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
        lc.SaveLogsToDB(Nothing)
    End Sub

End Class

''' <summary>
''' Supplies the grid's rows, row key and filter definitions for order records, and caches the
''' loaded dataset.
''' </summary>
Public Class MailOrderState
    Inherits GridViewState

    ''' <summary>
    ''' Cached dataset; Nothing makes the next DS_MailOrder read reload from the database.
    ''' </summary>
    Private m_MailOrderDS As MailOrderDS

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' Reading the table triggers the lazy load through DS_MailOrder.
            Return DS_MailOrder.MailOrder
        End Get
    End Property

    Public Property DS_MailOrder() As MailOrderDS
        Get
            ' CheckFirstLoading runs on every read, before the cache test.
            CheckFirstLoading()
            If m_MailOrderDS Is Nothing Then
                ' Only the first entry of CurrentFilter is combined into a WHERE fragment and
                ' parameters. GetByFilter applies these together with the current procedure id.
                Dim F As New CombinedFilterParams(CurrentFilter.First, " WHERE ")
                m_MailOrderDS = MailOrderBO.GetByFilter(AMAState.ManProcId, F.FilterWhere, F.FilterParams)
                For Each row As MailOrderDS.MailOrderRow In m_MailOrderDS.MailOrder
                    ' Each loaded row gets _mail_no from its text mail_number through
                    ' StringUtil.CastStrToLong, once per load.
                    row._mail_no = StringUtil.CastStrToLong(row.mail_number)
                Next
            End If
            Return m_MailOrderDS
        End Get
        Set(ByVal value As MailOrderDS)
            ' Assigning replaces the cache directly, which skips both the filtered load and the
            ' _mail_no pass.
            m_MailOrderDS = value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        ' The next data read reloads using whatever filter is current then.
        m_MailOrderDS = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' mail_id identifies rows in the grid.
            Return "mail_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
        Get
            ' The filter fields and the predefined filters both come from MailOrderFO.
            Return MailOrderFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As IList
        Get
            Return MailOrderFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            ' Marks this state's filters as the MailOrder kind.
            Return AMAFilterTypes.MailOrder
        End Get
    End Property

End Class
End Namespace
