' Runs a two-step wizard that copies the documents of chosen procedures from file storage into a
' local offline database. The first panel collects the procedures; pressing Next shows a
' confirmation dialog, and on OK the form moves to the second panel. It then bumps a counter in
' the ReplicaBase table and builds a replica from the procedures' folder paths, taken relative to
' the storage root. A background worker builds the replica, with its log and progress sent to the
' result panel. When the worker completes, the outcome decides whether the form closes with
' DialogResult OK.
Imports System.IO
Imports System.Data.OleDb
Imports GALRIRIX
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DB
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class OfflineModeForm

	''' <summary>
	''' Used only to record errors from the replica worker.
	''' </summary>
	Private _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(OfflineModeForm))

	Public _workingFolder As String

	Private _replica As SyncData.Replica

	Private _error As Exception

	Private _syncResult As New OfflineDatabaseControl()
	Private _procedureSelection As New ProcedureSelectionStep()
	Private _success As Boolean

	'Steps
	Protected _currentStep As Integer = 0

	''' <summary>
	''' The position of each panel is its step index, and it must line up with _stepTitles and
	''' _stepDescriptions.
	''' </summary>
	Protected _stepPanels As New ArrayList()

	Protected _stepTitles As String() = New String() {"Выберите процедуры для синхронизации", "Сохранение"}

	Protected _stepDescriptions As String() = New String() {"Выберите процедуры, по которым вы хотите перенести документы из файлового хранилища локально.", "Процедуры сохраняются на ваш компьютер."}

	Public Sub New()
		'Дизайнер Windows Forms требует следующий вызов.
		InitializeComponent()

		GoogleAnalytics.Instance.SendScreen([Text])
	End Sub

#Region "Управление шагами"

	Private Sub FormCreateReplica_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		_stepPanels.Add(_procedureSelection)
		_stepPanels.Add(_syncResult)
		InitControls()

		SwitchToStep(0)
	End Sub

	Private Sub InitControls()
		Dim ctrl As Control
		For Each ctrl In _stepPanels
			ctrl.Dock = DockStyle.Fill
			ctrl.Visible = False
			ctrl.Enabled = False
			Me.Controls.Add(ctrl)
			' Each panel goes to the front of the z-order, so as a Fill-docked control it takes
			' the space left over by the other docked controls.
			Me.Controls.SetChildIndex(ctrl, 0)
		Next
	End Sub

	Private Sub InitReplica(ByVal cardPaths As String())
		UpdateCountReplicaBase()
		' A new replica is built on every call from the connected database path, the open
		' connection string, the storage root and the relative card paths.
		_replica = New SyncData.AMAReplica(Settings.Instance.AConnectedDBPath, DB.g_Connection.ConnectionString, Settings.Instance.AConnectedFMRoot, cardPaths)
		' The result panel is attached before the worker starts, so it receives progress and log
		' output from the beginning.
		_syncResult.Attach(_replica.WorkerCreateReplica, _replica.LoggerMerge)
		AddHandler _replica.WorkerCreateReplica.RunWorkerCompleted, AddressOf WorCreateReplica_RunWorkerCompleted
		AddHandler _replica.LoggerMerge.EventAppendInLog, AddressOf _syncResult.AppendLog
	End Sub

	Private Sub UpdateCountReplicaBase()
		Try
			' Only the first row of ReplicaBase is read and updated.
			Dim m_Command As New OleDbCommand("Select replica_id, replicaBase_Count From ReplicaBase", g_Connection)
			Using m_Reader As OleDbDataReader = m_Command.ExecuteReader()
			' When the table is empty, a row with a fresh Guid and a count of 1 is created.
			If Not m_Reader.Read() Then
				Dim mc As New OleDbCommand("INSERT INTO ReplicaBase (replica_id, replicaBase_Count) VALUES(?, ?)", g_Connection)
				mc.Parameters.Add("", OleDbType.Guid).Value = Guid.NewGuid
				mc.Parameters.Add("", OleDbType.Integer).Value = 1
				mc.ExecuteNonQuery()
			Else
				Dim mc As New OleDbCommand("UPDATE ReplicaBase SET replicaBase_Count = ? WHERE replica_id = ?", g_Connection)
				' For a stored count of 3, this writes 4 to that row.
				mc.Parameters.Add("", OleDbType.Integer).Value = CInt(m_Reader("replicaBase_Count")) + 1
				mc.Parameters.Add("", OleDbType.Guid).Value = CType(m_Reader("replica_id"), Guid)
				mc.ExecuteNonQuery()
			End If
			End Using
		Catch ex As Exception
			' Any failure here is rethrown as a BOException, which btnNext_Click shows as a
			' warning.
			Throw New BOException("Ошибка при обновлении числа автономных баз", ex)
		End Try
	End Sub

	Private Sub SwitchToStep(ByVal stepIndex As Integer)
		For Each control As Control In _stepPanels
			control.Visible = False
			control.Enabled = False
		Next

		Dim currentControl As Control = _stepPanels(stepIndex)

		currentControl.Visible = True
		currentControl.Enabled = True
		'Сменим текст заголовка
		lblStepDesc.Text = _stepTitles(stepIndex)
		lblStepSubDesc.Text = _stepDescriptions(stepIndex)

		_currentStep = stepIndex

		' With two panels, Next stays enabled on step 0 and is disabled on step 1 (1 < 1 is
		' false).
		btnNext.Enabled = stepIndex < _stepPanels.Count - 1
	End Sub

	Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
		Try
			' The Finally block restores the cursor even on the Exit Sub paths.
			Cursor = Cursors.WaitCursor

			Dim nextStep As Integer = _currentStep + 1

			Try
				Select Case _currentStep
					' Once the result step is showing, Next simply closes the form.
					Case 1
						Me.Close()
						Exit Sub
				End Select
			Catch ex As Exception
				Alert.Warning(Me, ex.Message)
				Exit Sub
			End Try

			Dim confirmForm As New ReplicaConfirmForm()
			If confirmForm.ShowDialog(Owner) = DialogResult.OK Then
				Interop.Datamart.DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, Interop.Datamart.DMStatisticSections.ReplicaFinished)
				' The form switches to step 1 before the replica starts, so _currentStep is 1 by
				' the time the Select runs.
				SwitchToStep(nextStep)
				Try
					Select Case _currentStep
						Case 1
							InitReplica(GetReplicaCards())
							' The working folder is passed to the worker as a one-element string
							' array.
							_replica.WorkerCreateReplica.RunWorkerAsync(New String() {_workingFolder})
					End Select
				Catch ex As Exception
					Alert.Warning(Me, ex.Message)
				End Try
			End If

		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Function GetReplicaCards() As String()
		' Список путей к карточкам выбранных процедур
		Dim m As New List(Of String)

		For Each row As ManagerProcedureDS.ManagerProcedureRow In _procedureSelection.SelectionRows
			Dim folderPath As String = FileStorageBO.GetProcedureFolderPath(row.manager_id, row.deptor_id, row.procedure_id, Nothing)

			' With folder "D:\Store\M1\P5\" and root "D:\Store", Replace gives "\M1\P5\", and Trim
			' then gives "M1\P5".
			m.Add(TrimPathFragment(folderPath, Settings.Instance.AConnectedFMRoot))
		Next

		Return m.ToArray
	End Function

	''' <summary>
	''' Завершение создания реплики. Обработка результата
	''' </summary>
	Private Sub WorCreateReplica_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
		' If the form is no longer visible, the result is ignored.
		If Me.Visible Then

			If e.Error IsNot Nothing Then
				_logger.[Error](e.Error)

				If TypeOf e.Error Is SyncData.SyncException Or TypeOf e.Error Is IO.IOException Then
					Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.Error.Message))
				ElseIf TypeOf e.Error Is OleDb.OleDbException Then
					Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
				Else
					Alert.ShowErrorBox(e.Error, Nothing)
				End If

			ElseIf Not e.Cancelled Then
				' Only a run that finishes without error and without cancellation marks success,
				' which the Closing handler turns into DialogResult OK.
				_success = True
				Alert.Info(Me, "Вы успешно перешли в автономный режим. " + Chr(13) + Chr(10) + "Для перехода обратно в основной режим нажмите на соответствующую иконку в верхнем правом углу окна программы.")
			End If

			btnCancel.Text = "Закрыть"
		End If
	End Sub

	Private Sub FormCreateReplica_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		If _replica IsNot Nothing AndAlso _replica.WorkerCreateReplica.IsBusy Then

			Try
				' The worker is held suspended while the question is open, and the Finally block
				' lifts the suspension whatever the answer.
				DirectCast(_replica.WorkerCreateReplica, SyncData.BackgroundWorkerTimer).Suspend = True

				If Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
					_replica.WorkerCreateReplica.CancelAsync()
				Else
					' Answering No keeps the form open and leaves the worker running.
					e.Cancel = True
					Exit Sub
				End If
			Finally
				DirectCast(_replica.WorkerCreateReplica, SyncData.BackgroundWorkerTimer).Suspend = False
			End Try

		End If

		Me.DialogResult = IIf(_success, DialogResult.OK, DialogResult.Cancel)

	End Sub

	Public Shared Function TrimPathFragment(ByVal value As String, ByVal fragment As String) As String
		' Replace removes every occurrence of the fragment, not only a leading one, before the
		' backslashes at both ends are trimmed.
		Return value.Replace(fragment, String.Empty).Trim("\"c)
	End Function

#End Region

End Class
End Namespace
