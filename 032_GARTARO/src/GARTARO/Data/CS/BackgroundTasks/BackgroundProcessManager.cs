/*
 * Runs a separate background-tasks executable and exchanges line-delimited JSON messages with it
 * over a local named pipe. A static `Instance` holds the one active manager.
 * `DoStartBackgroundTasks` either attaches to a running process of that name or launches a new one
 * with the app settings as arguments. A background task then connects the pipe, sends the stored
 * `TasksWorkerInfo`, and reads incoming messages, which go to the bridge. Commands go out
 * fire-and-forget through `DoSendCommand`, and stopping closes the pipe and clears `Instance`.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.BackgroundTasks;

namespace GARTARO.Data.CS.BackgroundTasks
{
    public class BackgroundProcessManager : IDisposable
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(BackgroundProcessManager));

        private Process _process;
        /// <summary>
        /// The pipe and its writer are created on the connect task and disposed under `_pipeLock`
        /// in `StopBackgroundWorker`.
        /// </summary>
        private NamedPipeClientStream _pipeClient;
        private StreamWriter _writer;
        private IBackgroundProcessManagerBridge _bridge;
        /// <summary>
        /// Checked by the read loop before each line, so clearing it ends reading after the current
        /// message.
        /// </summary>
        private bool _isRunning = true;
        private readonly object _pipeLock = new object();

        /// <summary>
        /// The payload that `RunTasksWorker` sends once the pipe connects.
        /// </summary>
        public TasksWorkerInfo _info;

        public static BackgroundProcessManager Instance { get; private set; }

        /// <summary>
        /// Packs every AppSettings key into JSON shaped like {"AppSettings":{"key":"value"}} and
        /// Base64-encodes the UTF-8 bytes. The result has no spaces or quotes, so it reaches the
        /// child process as one command-line argument.
        /// </summary>
        private static string GetConfigurationArguments()
        {
            var configDictionary = new Dictionary<string, object>();

            // Сериализуем только AppSettings
            var appSettingsDict = new Dictionary<string, string>();

            // Получаем все ключи из AppSettings
            foreach (string key in ConfigurationManager.AppSettings.AllKeys)
            {
                appSettingsDict[key] = ConfigurationManager.AppSettings[key];
            }

            configDictionary["AppSettings"] = appSettingsDict;

            if (configDictionary.Count == 0)
                return string.Empty;

            // Сериализуем словарь в JSON
            var json = JsonConvert.SerializeObject(configDictionary);

            // Конвертируем в Base64 для безопасной передачи через командную строку
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(json));
        }

        /// <summary>
        /// Does nothing while a manager exists, so repeated calls neither start a second process
        /// nor open a second pipe.
        /// </summary>
        public static void DoStartBackgroundTasks(TasksWorkerInfo info, IBackgroundProcessManagerBridge bridge)
        {
            if (Instance != null)
                return;

            Instance = new BackgroundProcessManager();
            Instance.StartBackgroundTasks(info, bridge);
        }

        /// <summary>
        /// True only when a process with the worker's name exists and this side also holds a
        /// manager.
        /// </summary>
        public static bool BackgroundTasksIsRunning()
        {
            var runningProcesses =
                Process.GetProcessesByName(Path.GetFileNameWithoutExtension(BackgroundTasksPipeMessage.APP_NAME_EXE));
            return runningProcesses.Length > 0 && Instance != null;
        }

        public static void DoStopBackgroundWorker()
        {
            if (Instance == null)
                return;

            Instance?.StopBackgroundWorker();
        }

        /// <summary>
        /// Returns at once; the send runs on the thread pool, and if no manager exists the command
        /// is dropped.
        /// </summary>
        public static void DoSendCommand(BackgroundTasksPipeEventType eventType, object payload)
        {
            Task.Run(() => Instance?.SendCommandAsync(eventType, payload));
        }

        /// <summary>
        /// Sends the info stored on the current `Instance`, not on a particular manager object.
        /// </summary>
        public static void RunTasksWorker()
        {
            DoSendCommand(BackgroundTasksPipeEventType.RunTasksWorker, Instance._info);
        }

        public static void StopTasksWorker()
        {
            DoSendCommand(BackgroundTasksPipeEventType.StopTasksWorker, null);
        }

        public void StartBackgroundTasks(TasksWorkerInfo info, IBackgroundProcessManagerBridge bridge)
        {
            _info = info;
            _bridge = bridge;

            const string exeName = BackgroundTasksPipeMessage.APP_NAME_EXE;

            // Matches by process name only; if several are found, the first one is used and no new
            // process is started.
            var existingProcesses = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(exeName));

            if (existingProcesses.Length > 0)
            {
                _process = existingProcesses[0];
                // Если процесс уже запущен, подключаемся к нему
                Task.Run(() => ConnectToBackgroundTasksWorkerAsync());
                return;
            }

            _process = new Process();
            _process.StartInfo.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory; // Рабочая директория
            _process.StartInfo.FileName = exeName; // Имя EXE файла
            // An attached existing process keeps whatever arguments it was started with; only a
            // fresh launch gets the current settings.
            _process.StartInfo.Arguments = GetConfigurationArguments();

            // Launching through the shell with a hidden window style keeps the worker out of sight
            // unless the console setting is on.
            if (!OBVEVO.Common.Settings.Instance.ShowBackgroundTasksConsole)
            {
                _process.StartInfo.UseShellExecute = true; // С использованием оболочки Windows
                _process.StartInfo.CreateNoWindow = true; // Не создавать окно
                _process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden; // Скрыть окно
            }

            _process.Start();

            // Connection runs on the thread pool, so `StartBackgroundTasks` returns before the
            // pipe is ready.
            Task.Run(() => ConnectToBackgroundTasksWorkerAsync());
        }

        private async Task ConnectToBackgroundTasksWorkerAsync()
        {
            try
            {
                // "." names the local machine; both directions are used, since commands go out and
                // view updates come back on the same pipe.
                _pipeClient = new NamedPipeClientStream(
                    ".",
                    BackgroundTasksPipeMessage.PIPE_NAME,
                    PipeDirection.InOut,
                    PipeOptions.Asynchronous
                );

                // Waits up to 15 seconds for the worker's pipe server; on failure the exception is
                // logged and the finally block tears this manager down.
                _pipeClient.Connect(15000);

                lock (_pipeLock)
                {
                    // `AutoFlush` pushes each written line to the worker immediately.
                    _writer = new StreamWriter(_pipeClient, new UTF8Encoding(false)) { AutoFlush = true };
                }

                // The first command after connecting tells the worker to start, carrying `_info`.
                RunTasksWorker();

                // The reader is opened with `leaveOpen` true, so disposing it leaves the pipe for
                // `StopBackgroundWorker` to close.
                using (var reader = new StreamReader(_pipeClient, new UTF8Encoding(false), true, 1024, true))
                {
                    // Reading stops when stopped, disconnected, at end of stream or on an empty
                    // line. Every exit path reaches the finally block, which disposes this manager
                    // and clears Instance if it still holds this manager.
                    while (_isRunning && _pipeClient.IsConnected && !reader.EndOfStream)
                    {
                        var message = await reader.ReadLineAsync();
                        if (string.IsNullOrEmpty(message)) break;

                        // A failure on one message skips only that line; reading continues.
                        try
                        {
                            ProcessMessage(message);
                        }
                        catch { }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error("Произошла ошибка при подключении и/или чтении сообщений от процесса BackgroundTasks", ex);
            }
            finally
            {
                Dispose();
            }
        }

        private void ProcessMessage(string data)
        {
            try
            {
                // Each line is an envelope whose `JsonPayload` is itself a JSON string, so the
                // payload is deserialized a second time by type.
                var response = JsonConvert.DeserializeObject<BackgroundTasksPipeMessage>(data);
                if (response == null)
                    return;

                switch (response.EventType)
                {
                    // Only view-update events are acted on; any other event type is read and
                    // ignored.
                    case BackgroundTasksPipeEventType.UpdateViewForNewData:
                    {
                        var receivedData = JsonConvert.DeserializeObject<BackgroundTasksInfo>(response.JsonPayload);
                        _bridge.UpdateViewForNewData(receivedData);
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                // The raw line is logged as well so a malformed message can be inspected.
                Log.Error("Произошла ошибка при попытке обработать сообщение от процесса BackgroundTasks", ex);
                Log.Error(data);
            }
        }

        public async Task SendCommandAsync(BackgroundTasksPipeEventType eventType, object payload)
        {
            try
            {
                // With no connected pipe or writer the command is silently dropped, for example
                // before connecting or after stopping.
                if (_pipeClient?.IsConnected == true && _writer != null)
                {
                    // The payload is serialized into a string first and then wrapped, matching the
                    // two-step decoding in `ProcessMessage`; a null payload becomes the text
                    // "null".
                    var command = JsonConvert.SerializeObject(new BackgroundTasksPipeMessage
                    {
                        EventType = eventType,
                        JsonPayload = JsonConvert.SerializeObject(payload)
                    });

                    // One command per line, since the other side reads line by line.
                    await _writer.WriteLineAsync(command);
                    await _writer.FlushAsync();
                }
            }
            catch (Exception ex)
            {
                // Logs the event and, if it can be serialized, its payload before the error
                // itself.
                Log.Info($"Отправка события: {eventType}");
                try 
                { 
                    if (payload != null) 
                    Log.Info($"Отправляемые данные: {JsonConvert.SerializeObject(payload)}"); 
                } 
                catch (Exception) 
                { 
                    Log.Info($"Ошика при отправке даных"); 
                }
                Log.Error("Произошла ошибка при попытке обработать сообщение от процесса BackgroundTasks", ex);
            }
        }

        public void StopBackgroundWorker()
        {
            _isRunning = false;
            // Blocks the caller for half a second after signalling the read loop to stop.
            Thread.Sleep(500);

            lock (_pipeLock)
            {
                // Each disposal is guarded separately, so a second call, for example from
                // `Dispose` after a manual stop, finds nulls and does nothing.
                try { _writer?.Dispose(); } catch { }
                try { _pipeClient?.Dispose(); } catch { }
                _writer = null;
                _pipeClient = null;
            }

            // Clearing Instance allows DoStartBackgroundTasks to create a new manager later. Only
            // this manager clears it, so a manager started since then stays. The worker process
            // itself is not terminated here.
            if (Instance == this)
                Instance = null;
        }

        /// <summary>
        /// Runs the same shutdown as `StopBackgroundWorker`, so the connect task's finally block
        /// also clears `Instance`.
        /// </summary>
        public void Dispose()
        {
            StopBackgroundWorker();
        }
    }
}
