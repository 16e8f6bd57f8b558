' Lists the general mail records of the selected procedure in a grid and handles adding, editing,
' deleting and printing them. MailOtherGrid fixes the column layout, gets its controller from the
' shared MailOtherController instance, and gets rows from a new MailOtherState. The state queries
' MailOtherBO.GetByFilter with the current filter on first access and reuses the result until
' ClearDataSource drops it. The controller makes its listed commands depend on a selected
' procedure and, when enterprise mode is on, checks a permission before creating, deleting or
' printing. Edits and deletions finish by issuing Refresh so the grid reloads.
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
Public Class MailOtherGrid
    Inherits ExtGridControl

    ''' <summary>
    ''' Shared default columns. The date column is given an ascending sort direction, and
    ''' has_pinned_file is a Boolean column that receives a file-cell viewer in LoadInterface.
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
    ''' Reads ignore what was assigned and return the shared MailOtherController, so the grid tracks
    ''' the latest constructed controller. Writes only reach the base class.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return MailOtherController.MailOtherControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' A new MailOtherState with an empty cache is built on every read; its rows load when
    ''' DS_MailOther is first read.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New MailOtherState(Me)
        End Get
    End Property

    ''' <summary>
    ''' CType raises InvalidCastException when State is not a MailOtherState.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(State, MailOtherState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            ' Nothing means the grid starts without grouping.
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
            Return "MailOther grid"
        End Get
    End Property

    ''' <summary>
    ''' The viewer is attached only after the base layout is loaded, and only if that layout has a
    ''' has_pinned_file column.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal keepIdentification As Boolean)
        MyBase.LoadInterface(keepIdentification)
        If Not ContentViewGrid.Grid.Columns("has_pinned_file") Is Nothing Then
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer
        End If
    End Sub

    Protected Overrides Sub OnGridLoading()
        ' The number column sorts through NumericSuffixComparer rather than the default comparer.
        ' No Nothing check is made here, so mail_number has to be present when the grid loads.
        ContentViewGrid.Grid.Columns("mail_number").DataComparer = New Global.Collections.NumericSuffixComparer()
    End Sub
End Class

Public Class MailOtherController
    Inherits MailController

    ''' <summary>
    ''' Logger shared by all instances, used when a permission check throws.
    ''' </summary>
    Private Shared g_Logger As ILog = LogManager.GetLogger(GetType(MailOtherController))
    ''' <summary>
    ''' The controller returned to MailOtherGrid; it is Nothing until a controller has been created.
    ''' </summary>
    Private Shared s_MailOtherControllerInstance As MailOtherController = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Constructing a controller overwrites the shared one, so earlier controllers are no
        ' longer reached through the grid.
        s_MailOtherControllerInstance = Me
    End Sub

    Protected Overrides ReadOnly Property FirstAction() As OBVEVO.UIBase.Action
        Get
            ' Add button on the toolbar, with visible text, that raises "NewMail".
            Return New ActionToolbar("NewMail", "Добавить", "TAddButton.png") With _
                    {.IsAdd = True, _
                     .IsVisibleText = True}
        End Get
    End Property

    Public Shared Property MailOtherControllerInstance() As MailOtherController
        Get
            Return s_MailOtherControllerInstance
        End Get
        Set(ByVal value As MailOtherController)
            ' Setting this switches the controller seen by every MailOtherGrid.
            s_MailOtherControllerInstance = value
        End Set
    End Property

    Public Shared Sub Initialize(ByVal view As IView)
        ' The constructor has already stored the new instance, so this line stores it a second
        ' time.
        s_MailOtherControllerInstance = New MailOtherController(view)
    End Sub

    ''' <summary>
    ''' The listed commands require a selected procedure. ShowMailProps further needs a single row,
    ''' DeleteMail and Print need a selection, and CreateMailRegistry stays disabled. Any other
    ''' command is answered by the base class without the procedure check. For example, with no
    ''' procedure selected, NewMail is disabled.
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
    ''' Commands that are not enabled are ignored silently. Enabled ones are run by the base class
    ''' with a wait cursor, errors go to an error box, and the cursor is reset in Finally in every
    ''' case.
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
    ''' Creating a record checks the Create permission in enterprise mode and uses Guid.Empty as the
    ''' id. Editing reads mail_id from the current row, cast to MailOtherRow.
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
            mailId = CType(AMAState.CurrentRow, MailOtherDS.MailOtherRow).mail_id
        End If
        ' The dialog gets the procedure id, the record id, the MailOther type and the current
        ' user, and is disposed by Using once it closes.
        Using dlg As MailRegistryForms.MailPropertiesForm = New MailRegistryForms.MailPropertiesForm(AMAState.ManProcId, mailId, DBCommon.MailTypeEnum.MailOther, WorkspaceState.CurrentUser.Id, False)
            dlg.ShowDialog(AMAState.MainForm)
        End Using
        ' The refresh does not depend on how the dialog was closed.
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        Try
            ' The Delete permission is required in enterprise mode. Denial or an exception stops
            ' the method before any deletion.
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

        ' One selected row gives the ending "ь"; two or more give "и".
        If Alert.YesNo(AMAState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(AMAState.SelectedRows.Count > 1, "и", "ь"))) Then
            ' Per row, the database record is deleted by mail_id, the attached-file folder is
            ' removed, and an audit entry may follow. If any step throws, the remaining rows are
            ' skipped, the rows already processed stay deleted, and Refresh is not reached.
            For Each row As MailOtherDS.MailOtherRow In AMAState.SelectedRows
                MailOtherBO.Delete(row.mail_id)

                ' The path is built from the row's procedure id, its mail_id and the MailOther
                ' type.
                AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath( _
                    row.manproc_id, row.mail_id, DBCommon.MailTypeEnum.MailOther), AMAState.MainForm)

                ' The audit entry is written only when ASaveLog is set and Launcher.Host.MaxDebtors is
                ' 0.
                If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    SaveLog(row)
                End If
            Next
            ' The grid is refreshed once, after the loop, and only if deletion was confirmed.
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' The Create permission is checked in enterprise mode before the selected rows go to
    ''' ReportBO.PrintMailOtherList.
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

        ReportBO.PrintMailOtherList(AMAState.SelectedRows)
    End Sub

    ''' <summary>
    ''' The log text always starts with the number; the name, the short date and the quoted notes
    ''' are appended only when set. For example, a row with number "3", no name, no date and notes
    ''' "x" yields "Запись № 3, заметки: "x"".
    ''' </summary>
    Private Sub SaveLog(ByVal row As MailOtherDS.MailOtherRow)
        Dim logString As String = "Запись № " & row.mail_number
        If Not row.Isdocument_nameNull Then
            logString = logString & " наименование: " & row.document_name
        End If
        If Not row.Issend_dateNull Then
            logString = logString & ", дата: " & row.send_date.ToShortDateString()
        End If
        ' Null and empty notes are both left out; Chr(34) closes the opening quote.
        If Not row.IsnotesNull AndAlso Not String.IsNullOrEmpty(row.notes) Then
            logString = logString & ", заметки: """ & row.notes & Chr(34)
        End If
        Dim lc As New LogsController
        ' The entry is tied to the row, the current user and the procedure, and is written to the
        ' database straight away.
        lc.AddLogsToRow(row, "Удалена запись ", logString, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
        lc.SaveLogsToDB(Nothing)
    End Sub
End Class

''' <summary>
''' Holds the loaded dataset of general mail records, along with the row key and filter settings the
''' grid asks for.
''' </summary>
Public Class MailOtherState
    Inherits GridViewState

    ''' <summary>
    ''' Nothing here forces a reload on the next DS_MailOther read.
    ''' </summary>
    Private m_MailOtherDS As MailOtherDS

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' Reading this table is what triggers loading.
            Return DS_MailOther.MailOther
        End Get
    End Property

    Public Property DS_MailOther() As MailOtherDS
        Get
            ' CheckFirstLoading is called on each read, whether or not the cache is filled.
            CheckFirstLoading()
            If m_MailOtherDS Is Nothing Then
                ' Only CurrentFilter.First is turned into the WHERE text and its parameters. These
                ' are passed to GetByFilter with the procedure id.
                Dim F As New CombinedFilterParams(CurrentFilter.First, " WHERE ")
                m_MailOtherDS = MailOtherBO.GetByFilter(AMAState.ManProcId, F.FilterWhere, F.FilterParams)
                For Each row As MailOtherDS.MailOtherRow In m_MailOtherDS.MailOther
                    ' _mail_no is computed from the mail_number text by StringUtil.CastStrToLong
                    ' for every row of each load.
                    row._mail_no = StringUtil.CastStrToLong(row.mail_number)
                Next
            End If
            Return m_MailOtherDS
        End Get
        Set(ByVal value As MailOtherDS)
            ' A dataset set here bypasses both the query and the _mail_no computation.
            m_MailOtherDS = value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        ' The following read reloads with the filter current at that time.
        m_MailOtherDS = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' Rows are keyed by mail_id.
            Return "mail_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
        Get
            ' Filter fields and predefined filters are taken from MailOtherFO.
            Return MailOtherFO.F
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As IList
        Get
            Return MailOtherFO.Instance.PredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            ' Tags these filters as the MailOther kind.
            Return AMAFilterTypes.MailOther
        End Get
    End Property
End Class

End Namespace
