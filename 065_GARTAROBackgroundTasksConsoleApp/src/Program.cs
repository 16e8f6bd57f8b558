#region Using Directives

using GARTARO.BackgroundTasks.ConsoleApp.Core;
using GARTARO.BackgroundTasks.ConsoleApp.Models;
using GARTARO.DBHelpers;
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.IO.Pipes;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

#endregion

namespace GARTARO.BackgroundTasks.ConsoleApp
{
	/// <summary>
	/// Console host: accepts one pipe client, runs commands it receives, and sends task status
	/// events back. It stays alive until Cleanup runs.
	/// </summary>
	class Program
	{
		#region Variables

		static Boolean isRunning = true;
		private static int _isDisposed = 0;

		private static NamedPipeServerStream pipeServer;
		private static StreamWriter pipeWriter;

		private static readonly object lockObj = new object(); // Для потокобезопасности отправки
		private static BackgroundRunner backgroundRunner;

		// Событие, которое сработает только когда приложение закроется
		private static readonly ManualResetEvent _keepAliveEvent = new ManualResetEvent(false);

		// Событие-заглушка, которое сработает, когда очистка полностью закончится
		private static readonly ManualResetEventSlim _cleanupCompletedEvent = new ManualResetEventSlim(false);

		#endregion

		#region Windows API interoperation methods

		private delegate bool ConsoleCtrlDelegate(int sig);

		[DllImport("kernel32.dll", SetLastError = true)]
		private static extern bool SetConsoleCtrlHandler(ConsoleCtrlDelegate callback, bool add);

		const int CTRL_C_EVENT = 0; // Ctrl+C нажат
		const int CTRL_BREAK_EVENT = 1; // Ctrl+Break нажат
		const int CTRL_CLOSE_EVENT = 2; // Пользователь закрыл окно консоли (кнопкой X)
		const int CTRL_LOGOFF_EVENT = 5; // Выход пользователя из системы
		const int CTRL_SHUTDOWN_EVENT = 6; // Завершение работы ОС

		/// <summary>
		/// The delegate given to native code has to stay referenced, or garbage collection could
		/// free it while the OS still calls it.
		/// </summary>
		static ConsoleCtrlDelegate _handler; // Ссылка, чтобы избежать GC

		#endregion

		#region Main methods

		static void Main(string[] args)
		{
			Logs<Program>.LogWarn("Запущена консоль для фоновой обработки задач");

			_handler = new ConsoleCtrlDelegate(ConsoleCtrlCheck);
			// kernel32 exists only on Windows; elsewhere ProcessExit below does the cleanup.
			try { SetConsoleCtrlHandler(_handler, true); } catch (Exception ex) when (ex is DllNotFoundException || ex is EntryPointNotFoundException) { }

			// Страховка для случаев, когда процесс завершается не через системную кнопку
			AppDomain.CurrentDomain.ProcessExit += (s, e) => Cleanup();

			ProcessArguments(args);

			// Allows one server instance, so only one client can connect; the client has to use
			// this pipe name.
			pipeServer = new NamedPipeServerStream(BackgroundTasksPipeMessage.PIPE_NAME, PipeDirection.InOut, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);

			// Has to be set before any database access, which begins only after a client sends
			// RunTasksWorker.
			DbConnectionUtils.SetDbConnectionFactory(() => new BackgroundTasksSettingsDbConnection());

			// Запускаем в фоне, чтобы не блокировать Main
			Task.Run(() => WaitForClientConnectionAsync());

			// ❗ КЛЮЧЕВОЙ МОМЕНТ: Блокируем выполнение Main
			// Программа будет стоять здесь до тех пор, пока не сработает _keepAliveEvent.Set()
			_keepAliveEvent.WaitOne();
		}

		/// <summary>
		/// args[0] is Base64 of UTF-8 JSON in the form {"AppSettings":{key:value}}; the values are
		/// written over this process's in-memory AppSettings. A parse error is logged, and the app
		/// goes on with the settings it already has.
		/// </summary>
		private static void ProcessArguments(String[] args)
		{
			// Если аргументов нет или есть системные аргументы — пропускаем их
			if (args.Length == 0 || args[0] == string.Empty)
				return;
			{
				try
				{
					// Декодируем JSON
					byte[] data = Convert.FromBase64String(args[0]);
					String json = Encoding.UTF8.GetString(data);

					// Парсим словарь настроек
					var importedConfig = JsonConvert.DeserializeObject<Dictionary<string, Dictionary<string, string>>>(json);

					if (importedConfig == null || !importedConfig.ContainsKey("AppSettings"))
					{
						Logs<Program>.LogInfo("Настроек нет, импорт не нужен");
						return;
					}
					// Внедряем в текущую конфигурацию
					var appSettings = ConfigurationManager.AppSettings;
					typeof(NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(appSettings, false, null);
					foreach (var setting in importedConfig["AppSettings"])
					{
						// Обновляем/добавляем настройку в реестр текущего процесса
						appSettings.Set(setting.Key, setting.Value);
					}

					Logs<Program>.LogInfo("Импорт настроек прошёл успешно.");
				}
				catch (Exception ex)
				{
					Logs<Program>.LogError("Произошла ошибка при импорте настроек.", ex);
				}
			}
		}

		#region Основная логика закрытия

		/// <summary>
		/// Returning true for these signals stops the default handler. For close, logoff and
		/// shutdown the OS still ends the process after its timeout, which is why the wait is
		/// capped at 5 s.
		/// </summary>
		private static bool ConsoleCtrlCheck(int sig)
		{
			// Список кодов, которые означают, что пользователь или ОС прерывают работу консоли
			switch (sig)
			{
				case CTRL_C_EVENT:
				case CTRL_BREAK_EVENT:
				case CTRL_CLOSE_EVENT:
				case CTRL_LOGOFF_EVENT:
				case CTRL_SHUTDOWN_EVENT:
					// Вызываем метод очистки
					Cleanup();

					// КЛЮЧЕВОЙ МОМЕНТ: Даем 5 секунд системе, чтобы очистка отработала полностью
					// Без этого CLR завершит процесс принудительно, прервав Database.Dispose()
					_cleanupCompletedEvent.Wait(5000);

					// true = перехватили событие, Ctrl+C будет проигнорирован системой
					return true;
			}

			return false; // Для прочих событий
		}
		private static void Cleanup()
		{
			// 1. Атомарная проверка: если очистка уже запущена или выполнена, выходим
			if (Interlocked.Exchange(ref _isDisposed, 1) == 1)
				return;

			Logs<Program>.LogWarn("Закрыли консоль для фоновой обработки задач");
			try
			{
				// Сигнализируем циклам остановиться
				isRunning = false;

				// Останавливаем раннер задач
				try { backgroundRunner?.Stop(); } catch { }

				// Очищаем пулы подключений к БД (если используете ADO.NET)
				try { DbConnectionUtils.ClearConnectionPools(); } catch { }

				// Закрываем обертки потоков
				try
				{
					if (pipeWriter != null)
					{
						pipeWriter.Close();
						pipeWriter.Dispose();
						pipeWriter = null;
					}
				}
				catch { }

				// Закрываем основной канал связи
				try
				{
					if (pipeServer != null)
					{
						pipeServer.Close();
						pipeServer.Dispose();
						pipeServer = null;
					}
				}
				catch { }

			}
			finally
			{
				// 2. КЛЮЧЕВОЙ МОМЕНТ: Сигнализируем основному потоку, что работа завершена!
				// Перехватчик CTRL_CLOSE теперь поймет, что можно выходить.
				_cleanupCompletedEvent.Set();
				// Setting this lets Main return and the process exit.
				_keepAliveEvent.Set();
			}
		}

		#endregion

		#endregion

		#region Background runner methods

		/// <summary>
		/// A repeated start command is ignored while running; the instance is reused so the
		/// SendJsonEvent link is kept.
		/// </summary>
		private static void DoBackgroundRunner(TasksWorkerInfo info)
		{
			// Запускаем алгоритм
			if (BackgroundRunner.IsRunning)
				return;

			if (backgroundRunner == null)
				backgroundRunner = new BackgroundRunner { SendJsonEvent = SendJsonEvent };
			backgroundRunner.Start(info);
		}

		/// <summary>
		/// Dispose calls Stop, which returns at once if the runner was created but never started.
		/// </summary>
		private static void StopBackgroundRunner()
		{
			// Останавливаем алгоритм
			backgroundRunner?.Dispose();
			backgroundRunner = null;
		}

		#endregion

		#region Pipe methods 

		private static async Task WaitForClientConnectionAsync()
		{
			try
			{
				Logs<Program>.LogInfo("Сервер запущен. Ожидание подключения клиента ...");

				await pipeServer.WaitForConnectionAsync(); // Ждём подключения wpf-приложению

				Logs<Program>.LogInfo("Клиент подключен. Инициализируем потоки связи...", System.ConsoleColor.Cyan);

				lock (lockObj)
				{
					// Created under lockObj so that SendJsonEvent never sees a writer that is half
					// set up.
					pipeWriter = new StreamWriter(pipeServer, new UTF8Encoding(false)) { AutoFlush = true };
				}

				// После подключения запускаем прослушку
				await ListenToPipeMessagesLoopAsync();
			}
			catch (Exception ex)
			{
				Console.Error.WriteLine("Критическая ошибка при ожидании клиента: " + ex.Message);
			}
		}
		private static async Task ListenToPipeMessagesLoopAsync()
		{
			// `leaveOpen: true` означает, что при закрытии StreamReader'а 
			// не будет закрыт сам поток pipeServer.
			using (StreamReader reader = new StreamReader(pipeServer, new UTF8Encoding(false), true, 1024, true))
			{
				// EndOfStream blocks synchronously until data comes or the client disconnects.
				while (isRunning && pipeServer.IsConnected && !reader.EndOfStream)
				{
					// Читаем JSON строчку, заканчивающуюся на "\n"
					String line = await reader.ReadLineAsync();

					if (!string.IsNullOrEmpty(line))
					{
						try
						{
							OnPipeMessage(line);
						}
						catch { /* Ловля выбросов от подписчиков */ }
					}

					// НИЧЕГО ТЯЖЕЛОГО ЗДЕСЬ НЕ ДЕЛАЕМ!
					// Пока мы творим какую-то рабочую магию в обработчике ниже, командный поток блокируется и
					// не может принимать новые сообщения от WPF. 
				}
			}
			Logs<Program>.LogInfo("Клиент отключился или поток завершен. Вышли из цикла чтения.", System.ConsoleColor.Red);
			// A client disconnect shuts down the whole process; the pipe is not reopened for
			// another client.
			Cleanup();
		}

		private static void OnPipeMessage(String rawJson)
		{
			try
			{
				var commonMessage = JsonConvert.DeserializeObject<BackgroundTasksPipeMessage>(rawJson);
				if (commonMessage == null)
					return;

				// Handled synchronously on the read loop, so StopBackgroundRunner blocks reading
				// until the workers have stopped.
				switch (commonMessage.EventType)
				{
					case BackgroundTasksPipeEventType.Shutdown:
						// Вызываем метод очистки
						Cleanup();
						break;
					
					case BackgroundTasksPipeEventType.RunTasksWorker:
						{
							Logs<Program>.LogInfo("Запуск фоновых процессов.", System.ConsoleColor.Green);
							
							var taskWorkerInfo = JsonConvert.DeserializeObject<TasksWorkerInfo>(commonMessage.JsonPayload);
							DoBackgroundRunner(taskWorkerInfo);
							break;
						}

					case BackgroundTasksPipeEventType.StopTasksWorker:
						Logs<Program>.LogInfo("Остановка фоновых процессов.", System.ConsoleColor.Red);
						
						StopBackgroundRunner();
						break;
					
					case BackgroundTasksPipeEventType.ErrorOccurred:
						Console.Error.WriteLine(rawJson);
						break;
				}
			}
			catch (Exception ex)
			{
				Logs<Program>.LogError("Произошла ошибка при обработке сообщения", ex);
			}
		}

		/// <summary>
		/// Called from worker threads; the lock keeps whole lines from interleaving. When no client
		/// is connected, the event is dropped.
		/// </summary>
		public static void SendJsonEvent(BackgroundTasksPipeEventType eventType, Object payload)
		{
			lock (lockObj)
			{
				try
				{
					if (pipeServer != null && pipeServer.IsConnected && pipeWriter != null)
					{
						var message = new BackgroundTasksPipeMessage
						{
							EventType = eventType,
							JsonPayload = JsonConvert.SerializeObject(payload)
						};

						String json = JsonConvert.SerializeObject(message);
						pipeWriter.WriteLine(json);
						pipeWriter.Flush(); // Немедленная отправка
					}
				}
				catch
				{
					// Пропускаем, если клиент закрыл канал в этот момент
				}
			}
		}

		#endregion
	}
}
