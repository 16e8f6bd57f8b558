' Runs a two-page wizard that prepares an offline copy of the selected procedures. The load
' handler stacks a procedure-selection page and a progress page in _steps, and UpdatePage shows
' one of them at a time. On Next from the first page, an agreement dialog must be accepted. After
' that, the ReplicaBase counter row is incremented, a new AMAReplica is built from settings and
' the selected procedure folders, and its worker runs with FolderPath. The completion handler
' reports the outcome and sets _isSuccess, which the Closing handler turns into the form's
' DialogResult.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.OleDb
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics
Imports GALRIRIX.SyncData
Imports Interop.Datamart


Namespace CreditorClaims
Public Class CreateReplicaForm

#Region " Fields "

    Private _log As ILog = LogManager.GetLogger(GetType(CreateReplicaForm))
    ''' <summary>
    ''' Passed as the only argument to the replica worker, so the caller must set it before the
    ''' second page is reached.
    ''' </summary>
    Public FolderPath As String
    Private _replica As Replica
    Private _exception As Exception
    ''' <summary>
    ''' Progress page at index 1; InitializeReplicaWorker attaches the worker and merge logger to
    ''' it.
    ''' </summary>
    Private _pageDocument As New OfflineDatabaseControl
    ''' <summary>
    ''' Selection page at index 0; its SelectionRows feed GetSelectionProcedureList.
    ''' </summary>
    Private _pageSelection As New ProcedureSelectionStep

    ''' <summary>
    ''' Set only by a run that ends with no error and no cancellation; read on closing to choose OK
    ''' or Cancel.
    ''' </summary>
    Private _isSuccess As Boolean

    Protected _currentStep As Integer = 0
    Protected _steps As New ArrayList
    ''' <summary>
    ''' Indexed in parallel with _steps, so each array needs an entry for every page index.
    ''' </summary>
    Protected _stepTitles As String() = _
        New String() {"Выберите процедуры для синхронизации", _
        "Сохранение"}
    Protected _stepDescriptions As String() = _
        New String() {"Выберите процедуры, по которым вы хотите перенести документы из файлового хранилища локально.", "Процедуры сохраняются на ваш компьютер."}

#End Region

#Region " Constructor and Overrides "

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub
    Private Sub FormCreateReplica_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The order of Add fixes the page indices that the Case branches in btnNext_Click rely on.
        _steps.Add(_pageSelection)
        _steps.Add(_pageDocument)

        SetPageContent()
        UpdatePage(0)
    End Sub
#End Region

#Region " Implementation "
    ''' <summary>
    ''' Добавляем на форму созданные в дизайнере UC
    ''' </summary>
    Private Sub SetPageContent()
        For Each control As Control In _steps
            control.Dock = DockStyle.Fill
            control.Visible = False
            control.Enabled = False
            Controls.Add(control)
            ' Moving each page to the front of the z-order makes WinForms dock it last, so Fill
            ' takes only the space left by the other docked controls.
            Controls.SetChildIndex(control, 0)
        Next
    End Sub

    ''' <summary>
    ''' Подготовка автономной базы
    ''' </summary>
    ''' <param name="procedureForLoad">Список процедур в ФХ, данные по которым надо загрузить</param>
    ''' <remarks>объект replica всегда пересоздается, чтобы заново считались значения из настроек</remarks>
    Private Sub InitializeReplicaWorker(ByVal procedureForLoad As String())
        ' The counter is updated before the replica exists; if it throws, btnNext_Click shows the
        ' message and no worker starts.
        IncrementReplicaBaseCount()
        _replica = New AMAReplica(Settings.Instance.AConnectedDBPath, DB.g_Connection.ConnectionString, Settings.Instance.AConnectedFMRoot, procedureForLoad)
        _pageDocument.Attach(_replica.WorkerCreateReplica, _replica.LoggerMerge)
        AddHandler _replica.WorkerCreateReplica.RunWorkerCompleted, AddressOf WorkerOnRunWorkerCompleted
        AddHandler _replica.LoggerMerge.EventAppendInLog, AddressOf _pageDocument.AppendLog
    End Sub

    ' увелечение числа автономных баз в БД
    Private Sub IncrementReplicaBaseCount()
        Try
            ' Only the first returned row is read, so a single counter row is updated however many
            ' exist.
            Dim cmdSelectReplicaBase As New OleDbCommand("Select replica_id, replicaBase_Count " _
                                    & "From ReplicaBase", DB.g_Connection)
            Dim drSelectReplicaBase As OleDbDataReader = cmdSelectReplicaBase.ExecuteReader
            If Not drSelectReplicaBase.Read() Then 'если автономных баз нет, то создадим одну 
                ' Closed before the insert because an OleDb connection cannot run another command
                ' while a reader on it is open.
                drSelectReplicaBase.Close()
                Dim cmdInsertReplicaBase As New OleDbCommand("INSERT INTO ReplicaBase (replica_id, replicaBase_Count) " _
                                      & "VALUES(?, ?)", DB.g_Connection)
                cmdInsertReplicaBase.Parameters.Add("", OleDbType.Guid).Value = Guid.NewGuid()
                cmdInsertReplicaBase.Parameters.Add("", OleDbType.Integer).Value = 1
                cmdInsertReplicaBase.ExecuteNonQuery()
            Else 'иначе инкрементируем счетчик
                Dim cmdUpdateReplicaBase As New OleDbCommand("UPDATE ReplicaBase SET replicaBase_Count = ? " _
                                          & "WHERE replica_id = ?", DB.g_Connection)
                ' Both values are taken before the reader is closed. For example, a stored count
                ' of 4 is written as 5 for the same replica_id. OleDb parameters are positional,
                ' so their order must match the ? marks.
                cmdUpdateReplicaBase.Parameters.Add("", OleDbType.Integer).Value = CInt(drSelectReplicaBase("replicaBase_Count")) + 1
                cmdUpdateReplicaBase.Parameters.Add("", OleDbType.Guid).Value = CType(drSelectReplicaBase("replica_id"), Guid)
                drSelectReplicaBase.Close()
                cmdUpdateReplicaBase.ExecuteNonQuery()
            End If
        Catch ex As Exception
            ' Any failure, including the select, is rethrown with the original exception as the
            ' inner one.
            Throw New BOException("Ошибка при обновлении числа автономных баз", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Update GUI Page
    ''' </summary>
    ''' <param name="pageIndex"></param>
    Private Sub UpdatePage(ByVal pageIndex As Integer)
        For Each control As Control In _steps
            control.Visible = False
            control.Enabled = False
        Next

        ' pageIndex must be valid for _steps and both text arrays; otherwise the call throws after
        ' every page has already been hidden.
        With DirectCast(_steps.Item(pageIndex), Control)
            .Visible = True
            .Enabled = True
            Me.lblStepDesc.Text = _stepTitles(pageIndex)
            Me.lblStepSubDesc.Text = _stepDescriptions(pageIndex)
        End With
        _currentStep = pageIndex

        ' With two pages, index 0 gives 0 < 1 and enables Next, while index 1 gives 1 < 1 and
        ' disables it.
        Me.btnNext.Enabled = (_currentStep < (_steps.Count - 1))
    End Sub
    ''' <summary>
    ''' Для каждой страницы делает выполним свою инструкцию
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim mPageIndex As Integer = Me._currentStep + 1

            Try
                ' From the last page the button closes the form; from the first page this block
                ' does nothing.
                Select Case _currentStep
                    Case 1 'закончили выбор баз
                        Close()
                        Exit Sub
                End Select
            Catch ex As Exception
                Alert.Warning(Me, ex.Message)
                Exit Sub
            End Try

            ' переходим между страницами
            Using formDownload As New OfflineAgreementForm
            ' Any result other than OK leaves the wizard on the current page.
            If formDownload.ShowDialog(Owner) = DialogResult.OK Then
                DMStatisticSender.Instance.SendStatistic("", "", "", DMStatisticSections.OfflineDatabase)
                ' UpdatePage sets _currentStep to the new index, so the Select below sees 1 after
                ' leaving page 0 and starts the worker.
                UpdatePage(mPageIndex)
                Try
                    Select Case _currentStep
                        Case 0 ' страница выбора процедур уже закончена, просим на следующей инициализировать процесс создания автономной базы данных
                        Case 1 'страница начала выполнения
                            InitializeReplicaWorker(GetSelectionProcedureList)
                            _replica.WorkerCreateReplica.RunWorkerAsync(New String() {FolderPath})
                    End Select
                Catch ex As Exception
                    Alert.Warning(Me, ex.Message)
                    Exit Sub
                End Try
            End If
            End Using
        Finally
            ' Runs on every exit, including the Exit Sub paths, so the wait cursor is always
            ' reset.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Формируем список Data-файлов в ФХ, данные по которым надо загрузить
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSelectionProcedureList() As String()
        Dim procedureListData As New System.Collections.Generic.List(Of String)
        For Each ProcedureRow As ManagerProcedureDS.ManagerProcedureRow In _pageSelection.SelectionRows
            Dim ProcedureFolderInFmRoot As String = FileStorageBO.GetProcedureFolderPath(ProcedureRow.manager_id, ProcedureRow.deptor_id, ProcedureRow.procedure_id, Nothing)

            'здесь мы сокращаем путь к файлам процедуры FOLDER в хранильщике, чтобы можно было поднять его в автономной базе
            'необходимо (а) аккуратно отбросить корень хранилища (б) слеш в конце или в начале быть не должно
            procedureListData.Add(StripPathSegment(ProcedureFolderInFmRoot, Settings.Instance.AConnectedFMRoot))
        Next
        ' An empty selection yields an empty array, which is still passed to the replica.
        Return procedureListData.ToArray()
    End Function

    Private Sub WorkerOnRunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        ' A completion that arrives while the form is not visible shows nothing and leaves
        ' _isSuccess unchanged.
        If Not Visible Then
            Exit Sub
        End If

        If Not e.Error Is Nothing Then
            _log.Error(e.Error)

            ' Every error is logged first. Sync and I/O errors show their own message, database
            ' errors get a generic text, and anything else opens the full error box.
            If TypeOf e.Error Is SyncException _
             Or TypeOf e.Error Is IO.IOException Then
                Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.Error.Message))

            ElseIf TypeOf e.Error Is OleDbException Then
                Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
            Else
                Alert.ShowErrorBox(e.Error)
            End If

        ElseIf Not e.Cancelled Then
            'успешное завершение процесса
            _isSuccess = True
            Alert.Info(Me, "Вы успешно перешли в автономный режим. " + ChrW(13) + ChrW(10) + _
                                      "Для перехода обратно в основной режим нажмите на соответствующую иконку в верхнем правом углу окна программы.")
        End If
        ' Runs for every visible completion: errors, cancellation and success alike.
        btnCancel.Text = "Закрыть"
    End Sub

    Private Sub WorkerOnClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If Not _replica Is Nothing _
        AndAlso _replica.WorkerCreateReplica.IsBusy Then
            Try
                ' Suspend stays set only while the confirmation question is open; Finally clears
                ' it whichever answer is given.
                _replica.WorkerCreateReplica.Suspend = True

                If Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
                    ' This only requests cancellation; the form goes on closing without waiting
                    ' for the worker.
                    _replica.WorkerCreateReplica.CancelAsync()
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            Finally
                _replica.WorkerCreateReplica.Suspend = False
            End Try
        End If

        ' Gives OK only after a successful run; closing at any other point, including before a run
        ' starts, gives Cancel.
        DialogResult = CInt(IIf(_isSuccess, DialogResult.OK, DialogResult.Cancel))
    End Sub
    ''' <summary>
    ''' Removes every occurrence of FMRoot, then all leading and trailing backslashes. For example,
    ''' "D:\FM\12\7" with root "D:\FM" becomes "\12\7" and then "12\7". An empty FMRoot makes
    ''' Replace throw ArgumentException.
    ''' </summary>
    Public Shared Function StripPathSegment(ByVal procedureFolder As String, ByVal FMRoot As String) As String
        Return procedureFolder.Replace(FMRoot, String.Empty).Trim("\"c)
    End Function
#End Region

End Class
End Namespace
