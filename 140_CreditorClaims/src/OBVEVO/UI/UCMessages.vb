' Loads the current user's messages on a BackgroundWorker and exposes them as a sorted, bindable
' list. Init makes a UCNotificationState the control's DataContext, and that state's constructor
' starts the first load. DoWork reads and filters rows, then passes the list through
' ReportProgress to ProgressChanged, which sorts it and replaces Messages. Each Refresh cancels
' any running load and starts a new one.
Imports System.Windows
Imports OBVEVO.Data
Imports System.Collections.ObjectModel
Imports System.Data
Imports OBVEVO.Common.CS.UI.Base
Imports System.Windows.Controls
Imports System.ComponentModel

Namespace OBVEVO.UI
Public Class UCMessages

	''' <summary>
	''' Shared, so each call to Init replaces the command used by every instance.
	''' </summary>
	Public Shared OpenObjectForm As BaseCommand

	Private _state As UCNotificationState

	Public ReadOnly Property State As UCNotificationState
		Get
			Return _state
		End Get
	End Property

	Public Sub Init(controller As CreditorClaims.MainForm2)
		OpenObjectForm = New CreditorClaims.MessageCommand(controller)
		Me.CommandBindings.Add(OpenObjectForm.Binding)
		_state = New UCNotificationState()
		Me.DataContext = State
	End Sub

	''' <summary>
	''' When the checkbox is unchecked and unread messages exist, every message in the list is
	''' marked read, not only the unread ones. The list is then reloaded so counts and order update.
	''' </summary>
	Private Sub cbMessages_Unchecked(sender As Object, e As RoutedEventArgs)
		If State.TopMessage.Count > 0 AndAlso State.Messages.LongCount(Function(i) i.IsReaded = False) > 0 Then
			Using _dbConnection = DB.GetConnectionByConfig
				_dbConnection.Open()
				BO.MessageBO.SetReaded(State.Messages.Select(Function(mes) mes.MessageRow).ToArray, _dbConnection)
				_dbConnection.Close()
			End Using
			State.Refresh()
		End If
	End Sub

	Public Sub Refresh()
		State.Refresh()
	End Sub

End Class

Public Class UCNotificationState
	Inherits NotifyPropertyChanged

	Private _topMessage As New TopMessage
	Private _messages As ObservableCollection(Of MessageObject)
	Private WithEvents _worker As BackgroundWorker = Nothing

	Public ReadOnly Property TopMessage As TopMessage
		Get
			Return _topMessage
		End Get
	End Property

	Public ReadOnly Property Messages As ObservableCollection(Of MessageObject)
		Get
			Return _messages
		End Get
	End Property

	Sub New()
		_worker = New BackgroundWorker
		_worker.WorkerReportsProgress = True
		_worker.WorkerSupportsCancellation = True
		InitMessages()
	End Sub

	Private Sub DoWork(sender As Object, e As DoWorkEventArgs) Handles _worker.DoWork
		Dim messagesFull As New List(Of MessageObject)
		If _worker.CancellationPending Then
			e.Cancel = True
			Return
		End If
		Dim allMessages As MessagesDS.MessagesDataTable = Nothing
		Dim activeAnalyticsQuery As AnalyticsQueryDS = Nothing
		Using dbConnection As IDbConnection = DB.GetConnectionByConfig()
			DB.OpenDbConnection(dbConnection)
			allMessages = BO.MessageBO.GetAll(CreditorClaims.WorkspaceState.CurrentUser.Id, dbConnection).Messages
			' The analytics lookup runs only when some row has object_type 4, since only those
			' rows use it.
			If allMessages.Cast(Of MessagesDS.MessagesRow).Any(Function(row) row.object_type = 4) Then
				activeAnalyticsQuery = AnalyticsQueryBO.GetByEmail(AMA.Analytics.API.AnalyticsAPI.Instance.GetCurrentEmail, dbConnection)
			End If
			dbConnection.Close()
		End Using
		' This is a deferred query, so each later Where or Any re-runs this filter over
		' allMessages. Rows with object_type 4 survive only if their object_id is among the loaded
		' analytics queries, and they are dropped when none were loaded.
		Dim msg = allMessages.Where(Function(row)
										If _worker.CancellationPending Then
											e.Cancel = True
											Return False
										End If
										If row.object_type = 4 Then
											If Not IsNothing(activeAnalyticsQuery) Then
												Return activeAnalyticsQuery.AnalyticsQuery.Any(Function(i) i.analytics_query_id = row.object_id)
											Else
												Return False
											End If
										End If
										Return True
									End Function)
		' Every unread message is kept, and read messages only fill the list up to 30 in total.
		' With 12 unread, at most 18 read are added; with 40 unread, none are.
		Dim limit As Integer = 30
		If msg.Any() Then
			For Each mes In msg.Where(Function(row) row.is_readed = False).ToArray()
				If _worker.CancellationPending Then
					e.Cancel = True
					Return
				End If
				messagesFull.Add(New MessageObject(mes))
			Next
		End If
		_topMessage.Count = messagesFull.Count
		If messagesFull.Count < limit Then
			For Each mes In msg.Where(Function(row) row.is_readed = True).ToArray()
				If _worker.CancellationPending Then
					e.Cancel = True
					Return
				End If
				If _worker.CancellationPending Then
					e.Cancel = True
					Return
				End If
				messagesFull.Add(New MessageObject(mes))
				If messagesFull.Count = limit Then
					Exit For
				End If
			Next
		End If
		If messagesFull.Count = 0 Then
			messagesFull.Add(New EmptyMessageObject)
		End If
		_worker.ReportProgress(0, messagesFull)
	End Sub

	Private Sub ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles _worker.ProgressChanged
		Dim b = TryCast(e.UserState, List(Of MessageObject))
		If b IsNot Nothing Then
			b.Sort(New MessageComparer)
			' Because the collection is replaced, bindings update only through the "Messages"
			' notification. "TopMessage" is raised for the count set in DoWork.
			_messages = New ObservableCollection(Of MessageObject)(b)
			OnPropertyChanged("Messages")
			OnPropertyChanged("TopMessage")
		End If
	End Sub

	Private Sub RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _worker.RunWorkerCompleted
		If e.Error IsNot Nothing Then
			MessageBox.Show(e.Error.Message)
		End If
	End Sub

	''' <summary>
	''' RunWorkerAsync fails while the worker is busy. A running load is therefore cancelled and the
	''' message loop is pumped with DoEvents until it stops, and then a fresh load starts.
	''' </summary>
	Private Sub InitMessages()
		If _worker.IsBusy = True Then
			_worker.CancelAsync()
			While _worker.IsBusy
				System.Windows.Forms.Application.DoEvents()
			End While
		End If
		_worker.RunWorkerAsync()
	End Sub

	Public Sub Refresh()
		InitMessages()
	End Sub

End Class

Public Class MessageComparer
	Implements IComparer(Of MessageObject)

	''' <summary>
	''' Unread messages sort before read ones, and within each group newer date_created comes first.
	''' So an unread message precedes a newer read one.
	''' </summary>
	Public Function Compare(x As MessageObject, y As MessageObject) As Integer Implements IComparer(Of MessageObject).Compare
		If Not x.IsReaded AndAlso y.IsReaded Then
			Return -1
		ElseIf x.IsReaded AndAlso Not y.IsReaded Then
			Return 1
		End If
		Return y.MessageRow.date_created.CompareTo(x.MessageRow.date_created)
	End Function
End Class

End Namespace
