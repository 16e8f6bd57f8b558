/*
 * Runs queued background tasks. A producer loop polls the database for runnable tasks, records
 * their ids in a shared set under a lock and adds them to a blocking queue. Worker loops take
 * tasks from that queue, mark them Executing, dispatch them by operation type to the controller,
 * and then record Completed or Error. Start builds the controller, queue and cancellation source,
 * and Stop cancels, waits for both loops, then disposes and clears them. Each status change is
 * saved through the DAO and announced through SendJsonEvent.
 */
#region Using Directives

using GARTARO.BackgroundTasks.ConsoleApp.Core;
using GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.DBHelpers;
using OBVEVO.Domain.BackgroundTasks;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

#endregion

namespace GARTARO.BackgroundTasks.ConsoleApp
{
	public class BackgroundRunner : IDisposable
	{
		#region Variables

		/// <summary>
		/// Number of worker loops Start creates; with 1, queued tasks run one at a time in the
		/// order they were added.
		/// </summary>
		const byte MAX_PARALLEL_TASKS = 1;
		/// <summary>
		/// Copied into the controller when Start runs InitVariables, so assign it before Start;
		/// changing it later does not reach the controller.
		/// </summary>
		public Action<BackgroundTasksPipeEventType, object> SendJsonEvent;

		private BackgroundRunnerController mainController;

		private readonly object _lockObj = new object();
		/// <summary>
		/// Ids of tasks that are queued or running, guarded by _lockObj. A task returned again by a
		/// later poll while still pending is skipped instead of being queued twice.
		/// </summary>
		private readonly HashSet<Guid> _processingTaskIds = new HashSet<Guid>();
		private BlockingCollection<BackgroundTasksInfo> _taskQueue;
		private CancellationTokenSource _cts;
		private Task _producerTask;
		private Task[] _workerTasks;

		/// <summary>
		/// Static, so it is shared by every instance; Start sets it and only the finally block of
		/// Stop clears it.
		/// </summary>
		public static Boolean IsRunning = false;

		private TasksWorkerInfo TasksWorkerInfo { get; set; }

		#endregion

		#region Initial methods

		private void InitVariables()
		{
			mainController = new BackgroundRunnerController { SendJsonEvent = SendJsonEvent };
			_taskQueue = new BlockingCollection<BackgroundTasksInfo>();
			_cts = new CancellationTokenSource();
			// The report jobs read procedures, debtors and managers through OBVEVO.Data, whose
			// table adapters work on DB.g_Connection; it is opened from the same settings.
			OBVEVO.Data.DB.OpenDatabaseConnectionBySettingsConfig(false);
		}

		#endregion

		#region Core methods

		/// <summary>
		/// Returns at once while IsRunning is set. Otherwise it keeps info, whose AuthorId filters
		/// the fetched tasks, and starts the producer and the workers on the thread pool with one
		/// shared token.
		/// </summary>
		public void Start(TasksWorkerInfo info)
		{
			if (IsRunning)
				return;

			IsRunning = true;

			TasksWorkerInfo = info;
			
			InitVariables();

			// Запускаем Producer
			_producerTask = Task.Run(() => PollDatabaseLoopAsync(_cts.Token));

			// Запускаем воркеры
			_workerTasks = new Task[MAX_PARALLEL_TASKS];
			for (int i = 0; i < MAX_PARALLEL_TASKS; i++)
			{
				_workerTasks[i] = Task.Run(() => WorkerLoop(_cts.Token));
			}
		}

		/// <summary>
		/// The order matters. Cancel wakes the loops from their delays and blocking takes, and
		/// CompleteAdding ends GetConsumingEnumerable; only then are both loops awaited. Returns at
		/// once when _cts is null, that is, before any Start or after an earlier Stop.
		/// </summary>
		public void Stop()
		{
			if (_cts == null)
				return;

			try
			{
				_cts.Cancel();
				_taskQueue.CompleteAdding(); // Сигнал воркерам, что больше задач не будет
				Task.WaitAll(_producerTask); // Ждём завершения цикла рассылки
				Task.WaitAll(_workerTasks); // Ждём завершения всех воркеров
			}
			catch (AggregateException)
			{
				// Подавляем ошибки отмены потоков (если менеджер задач остановит нас жестко, здесь может упасть)
			}
			finally
			{
				// The fields are cleared so that a later Stop without a new Start returns early.
				mainController = null;
				_taskQueue.Dispose();
				_cts.Dispose();
				_taskQueue = null;
				_cts = null;
				IsRunning = false;
			}
		}

		private async Task PollDatabaseLoopAsync(CancellationToken ct)
		{
			while (!ct.IsCancellationRequested)
			{
				try
				{
					// For connection type "MA", each fetch is preceded by an extra 10-second wait,
					// on top of the one-minute wait after it.
					if (DbConnectionUtils.GetConnectionTypeByConfig() == "MA")
					{
						await Task.Delay(TimeSpan.FromSeconds(10), ct);
					}

					// At most 5 tasks per poll.
					var tasks = FetchAndLockTasksFromAccess(5);
					if (tasks != null && tasks.Length > 0)
					{
						foreach (var task in tasks)
						{
							if (ct.IsCancellationRequested)
								break;

							lock (_lockObj)
							{
								// Checked again inside the lock; this break leaves the whole
								// foreach, not just the lock.
								if (ct.IsCancellationRequested)
									break;

								if (_processingTaskIds.Contains(task.Id))
									continue;

								_processingTaskIds.Add(task.Id);
							}

							_taskQueue.Add(task, ct);
						}
					}

					// Ждём перед следующим опросом БД
					await Task.Delay(TimeSpan.FromMinutes(1), ct);
				}
				catch (OperationCanceledException ex)
				{
					// Cancellation during any delay or Add ends the loop here.
					Logs<BackgroundRunner>.LogError("Отмена операции", ex);
					break;
				}
				catch (Exception ex)
				{
					Logs<BackgroundRunner>.LogError("Произошла ошибка при получении задач из БД", ex);
					// After other failures the next poll comes after 5 seconds instead of one
					// minute.
					await Task.Delay(TimeSpan.FromSeconds(5), ct); // Ждём перед следующей попыткой
				}
			}
		}

		private BackgroundTasksInfo[] FetchAndLockTasksFromAccess(byte limit)
		{
			return BackgroundTasksDAO.GetBackgroundTasksInfoForRun(limit, TasksWorkerInfo.AuthorId).ToArray();
		}

		/// <summary>
		/// GetConsumingEnumerable blocks until a task arrives. It ends once adding is complete and
		/// the queue is empty, and throws on cancellation; the outer empty catch absorbs that.
		/// </summary>
		private void WorkerLoop(CancellationToken ct)
		{
			try
			{
				foreach (var task in _taskQueue.GetConsumingEnumerable(ct))
				{
					Logs<BackgroundRunner>.LogInfo("Запущено выполнение задачи", System.ConsoleColor.Cyan);
					// Проверяем токен перед выполнением любой связки
					if (ct.IsCancellationRequested)
						return;

					try
					{
						// 1. Меняем статус на InProgress
						if (task.TaskCurrentStatus != TaskCurrentStatusType.Executing)
						{
							task.AddTaskDetail($"Обновление статуса задачи: {GetStatusText(TaskCurrentStatusType.Executing)}");
							UpdateTaskStatusAndUpdateDate(task, TaskCurrentStatusType.Executing);
						}

						// Проверяем токен перед долгими асинхронными работами
						if (ct.IsCancellationRequested)
							return;

						// Operation types other than these two do no work and are still marked
						// Completed below.
						switch (task.TaskOperationType)
						{
							case TaskOperationType.GenerationReportAU:
								{
									Logs<BackgroundRunner>.LogInfo("Запущена генерация отчётов АУ", System.ConsoleColor.Black);
									mainController.DoGenerationReportAU(task, ct);
									break;
								}

							case TaskOperationType.SendingReportToCreditorsViaEmail:
								{
									Logs<BackgroundRunner>.LogInfo("Запущена отправка кредиторам по электронной почте", System.ConsoleColor.Black);
									mainController.DoSendingReportToCreditorsViaEmail(task, ct);
									break;
								}
						}
						// Проверяем токен после успешного завершения работы
						if (ct.IsCancellationRequested)
							return;

						// 2. Меняем статус на Finished
						task.AddTaskDetail($"Обновление статуса задачи: {GetStatusText(TaskCurrentStatusType.Completed)}");
						// If cancellation arrives during the work, the return above skips this
						// step, so the stored status stays Executing.
						UpdateTaskStatusAndUpdateDate(task, TaskCurrentStatusType.Completed);
						Logs<BackgroundRunner>.LogInfo("Задача успешно выполнена", System.ConsoleColor.Green);
					}
					catch (BackgroundTasksAllSkippedException ex)
					{
						// Every failure path marks the task Error. Exception is caught last so
						// that the two specific types get their own handling.
						task.AddTaskDetail($"Обновление статуса задачи: {GetStatusText(TaskCurrentStatusType.Error)}");
						UpdateTaskStatusAndUpdateDate(task, TaskCurrentStatusType.Error);
						Logs<BackgroundRunner>.LogError("Задача была пропущена", ex);
					}
					catch (NotImplementedException ex)
					{
						task.AddTaskDetail($"Выполнение задачи ещё не реализовано");
						task.AddTaskDetail($"Обновление статуса задачи: {GetStatusText(TaskCurrentStatusType.Error)}");
						UpdateTaskStatusAndUpdateDate(task, TaskCurrentStatusType.Error);
						Logs<BackgroundRunner>.LogError("Выполнение задачи ещё не реализовано", ex);
					}
					catch (Exception ex)
					{
						task.AddTaskDetail($"Обновление статуса задачи: {GetStatusText(TaskCurrentStatusType.Error)}");
						UpdateTaskStatusAndUpdateDate(task, TaskCurrentStatusType.Error);
						Logs<BackgroundRunner>.LogError("Произошла ошибка", ex);
					}
					finally
					{
						// 3. Убираем из HashSet, чтобы Producer не считал задачу занятой
						lock (_lockObj)
						{
							// Also runs when the loop returns on cancellation, because finally
							// executes on return.
							_processingTaskIds.Remove(task.Id);
						}
						if (!ct.IsCancellationRequested)
						{
							Logs<BackgroundRunner>.LogInfo("Закончили выполнение задачи", System.ConsoleColor.Black);
						}
					}
				}
			}
			catch
			{
				// Выход при сигнале Cancel()
			}
		}

		#endregion

		#region Help

		/// <summary>
		/// Unknown values give an empty string, so the detail line ends after the colon.
		/// </summary>
		private static string GetStatusText(TaskCurrentStatusType establishedStatus)
		{
			switch (establishedStatus)
			{
				case TaskCurrentStatusType.Waiting: return "Ожидает";
				case TaskCurrentStatusType.Executing: return "Выполняется";
				case TaskCurrentStatusType.Pause: return "Пауза";
				case TaskCurrentStatusType.Canceled: return "Отмена";
				case TaskCurrentStatusType.Completed: return "Выполнен";
				case TaskCurrentStatusType.Error: return "Ошибка";
				default: return string.Empty;
			}
		}

		/// <summary>
		/// Sets TaskDateFinish only for Completed, with the same timestamp as the last update. A
		/// failed save is logged and swallowed, and the event is still sent in finally with the
		/// in-memory values.
		/// </summary>
		private void UpdateTaskStatusAndUpdateDate(BackgroundTasksInfo info, TaskCurrentStatusType status)
		{
			try
			{
				info.TaskCurrentStatus = status;
				info.TaskDateLastUpdate = DateTime.Now;
				if(status == TaskCurrentStatusType.Completed)
				{
					info.TaskDateFinish = info.TaskDateLastUpdate;
				}
				BackgroundTasksDAO.UpdateTaskStatusAndUpdateDate(info);
			}
			catch (Exception ex)
			{
				Logs<BackgroundRunner>.LogError("Закончили выполнение задачи", ex);
			}
			finally
			{
				SendJsonEvent?.Invoke(BackgroundTasksPipeEventType.UpdateViewForNewData, info);
			}
		}

		#endregion

		public void Dispose()
		{
			Stop();
		}
	}
}
