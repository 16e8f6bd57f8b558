/*
 * Runs a separate background worker process and talks to it over a named pipe, with one shared
 * client per process held in a static field. StartWorker creates the client, which either attaches
 * to an already running worker found by executable name or starts a new one with Base64 JSON
 * arguments. A background task then connects the pipe, sends the run command with WorkerInfo and
 * reads line-delimited JSON messages, forwarding data updates to the reporter. Outgoing events go
 * through SendEvent, which writes on the thread pool when a pipe is connected. When reading ends
 * or Shutdown is called, the writer and pipe are disposed and the static instance is cleared so a
 * later StartWorker can begin again.
 */
using AmaCore;
using App.Resources;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks;
using System;
using System.Configuration;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading.Tasks;

namespace App.Shared
{
    public class BackgroundWorkerClient : IDisposable
    {
        private Process workerProcess;
        private NamedPipeClientStream pipe;
        private StreamWriter writer;
        private IBackgroundTaskReporter reporter;
        /// <summary>
        /// Sent as the payload of the RunTasksWorker event once the pipe connects.
        /// </summary>
        public TasksWorkerInfo WorkerInfo;
        /// <summary>
        /// The one shared client. Shutdown clears it only while it still refers to that same
        /// client, so an older client's shutdown cannot remove a newer one.
        /// </summary>
        private static BackgroundWorkerClient instance;
        
        public static BackgroundWorkerClient GetInstance()
        {
            return instance;
        }
        
        private static void SetInstance(BackgroundWorkerClient value)
        {
            instance = value;
        }
        
        /// <summary>
        /// A second call while a client exists is ignored, even if its worker or pipe has since
        /// failed and not yet shut down.
        /// </summary>
        public static void StartWorker(TasksWorkerInfo workerInfo, IBackgroundTaskReporter taskReporter)
        {
            if (GetInstance() != null)
            {
                return;
            }
            SetInstance(new BackgroundWorkerClient());
            GetInstance().LaunchOrAttach(workerInfo, taskReporter);
        }
        
        /// <summary>
        /// True only when a process with the worker's executable name exists and a client is
        /// registered; either one alone gives false.
        /// </summary>
        public static bool IsWorkerRunning()
        {
            return Process.GetProcessesByName(Path.GetFileNameWithoutExtension(StringTable.WorkerExecutablePath())).Length > 0 && GetInstance() != null;
        }
        
        public static void StopInstance()
        {
            if (GetInstance() == null)
            {
                return;
            }
            GetInstance()?.Shutdown();
        }
        
        /// <summary>
        /// Fire-and-forget: returns at once, and the send runs on the thread pool. With no
        /// instance, nothing is sent.
        /// </summary>
        public static void SendEvent(BackgroundTasksPipeEventType eventType, object payload)
        {
            Task.Run(() => GetInstance()?.SendEventAsync(eventType, payload));
        }
        
        public static void SendRunTasksCommand()
        {
            SendEvent(BackgroundTasksPipeEventType.RunTasksWorker, GetInstance().WorkerInfo);
        }
        
        public static void SendStopTasksCommand()
        {
            SendEvent(BackgroundTasksPipeEventType.StopTasksWorker, null);
        }

        /// <summary>
        /// Returns before the pipe is connected, because connecting and reading run on a background
        /// task. An existing worker process found by name is attached to rather than started twice.
        /// </summary>
        public void LaunchOrAttach(TasksWorkerInfo workerInfo, IBackgroundTaskReporter taskReporter)
        {
            WorkerInfo = workerInfo;
            reporter = taskReporter;

            var processes = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(StringTable.WorkerExecutablePath()));
            if (processes.Length > 0)
            {
                workerProcess = processes[0];
                Task.Run(() => ConnectToRunningWorkerAsync());
                return;
            }
            workerProcess = new Process();
            workerProcess.StartInfo.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory;
            workerProcess.StartInfo.FileName = StringTable.WorkerExecutablePath();
            workerProcess.StartInfo.Arguments = BuildArguments();
            // When UseSignerPost is off, the worker starts through the shell with a hidden window;
            // otherwise it starts with the default process settings.
            if (!AppConfig.Current().UseSignerPost)
            {
                workerProcess.StartInfo.UseShellExecute = true;
                workerProcess.StartInfo.CreateNoWindow = true;
                workerProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            }
            workerProcess.Start();
            Task.Run(() => ConnectToStartedWorkerAsync());
        }
        
        /// <summary>
        /// Packs every appSettings entry into a dictionary under StringTable.AppSettingsKey(),
        /// serializes it to JSON and Base64-encodes the UTF-8 bytes, so the quotes and spaces of
        /// the JSON pass as one command-line token.
        /// </summary>
        private static string BuildArguments()
        {
            var arguments = new Dictionary<string, object>();
            var settings = new Dictionary<string, string>();
            foreach (var key in ConfigurationManager.AppSettings.AllKeys)
            {
                settings[key] = ConfigurationManager.AppSettings[key];
            }
            arguments[StringTable.AppSettingsKey()] = settings;
            if (arguments.Count == 0)
            {
                return string.Empty;
            }   
            {         
                var argumentsJson = JsonConvert.SerializeObject(arguments);            
                return Convert.ToBase64String(Encoding.UTF8.GetBytes(argumentsJson));                
            }
        }
        private static readonly ILog log = LogManager.GetLogger(typeof(BackgroundWorkerClient));
        private async Task ReadPipeAsync()
        {
            try
            {
                pipe = new NamedPipeClientStream(StringTable.PipeServerName(), StringTable.WorkerPipeName(), PipeDirection.InOut, PipeOptions.Asynchronous);
                // Waits up to 15000 ms (15 s) for the worker's pipe server; a timeout throws and
                // falls through to the error log and Dispose below.
                pipe.Connect(15000);
                // The writer is set under syncRoot so that it cannot race Shutdown's disposal of
                // it.
                lock (syncRoot)
                {
                    writer = new StreamWriter(pipe, new UTF8Encoding(false)) { AutoFlush = true };
                }
                // The run command is sent only after the writer exists, because SendEventAsync
                // silently drops events while the writer is null.
                SendRunTasksCommand();
                var reader = new StreamReader(pipe, new UTF8Encoding(false), detectEncodingFromByteOrderMarks: true, bufferSize: 1024, leaveOpen: true);
                try
                {
                    // Each message is one line of UTF-8 JSON. An empty line ends the loop just as
                    // a closed stream or a cleared isRunning does.
                    while (isRunning && pipe.IsConnected && !reader.EndOfStream)
                    {
                        var line = await reader.ReadLineAsync();
                        if (string.IsNullOrEmpty(line)) break;
                        try
                        {
                            HandleMessage(line);
                        }
                        catch
                        {
                        }
                    }
                }
                finally
                {
                    reader?.Dispose();
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.PipeConnectionErrorText(), ex);
            }
            finally
            {
                // Dispose calls Shutdown, which clears the static instance if it still holds this
                // client, so a later StartWorker builds a new client.
                Dispose();
            }
        }
        /// <summary>
        /// Unwraps the message envelope, whose JsonPayload is itself a JSON string, so the data is
        /// decoded twice. Only UpdateViewForNewData is acted on; other event types are ignored. Bad
        /// JSON is logged together with the raw line.
        /// </summary>
        private void HandleMessage(string message)
        {
            try
            {
                var pipeMessage = JsonConvert.DeserializeObject<BackgroundTasksPipeMessage>(message);
                if (pipeMessage == null)
                {
                    return;
                }
                switch (pipeMessage.EventType)
                {
                    case BackgroundTasksPipeEventType.UpdateViewForNewData:
                        var tasksInfo = JsonConvert.DeserializeObject<BackgroundTasksInfo>(pipeMessage.JsonPayload);
                        reporter.Report(tasksInfo);
                        break;
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.PipeMessageErrorText(), ex);
                log.Error(message);
            }
        }
        /// <summary>
        /// Skips the send when no pipe is connected or no writer exists. The payload is serialized
        /// into a string inside the envelope, and the envelope is then written as one line, which
        /// matches what the read loop expects.
        /// </summary>
        public async Task SendEventAsync(BackgroundTasksPipeEventType eventType, object payload)
        {
            try
            {
                if (pipe != null &&
                    pipe.IsConnected &&
                    writer != null)
                {
                    var pipeMessage = new BackgroundTasksPipeMessage
                    {
                        EventType = eventType,
                        JsonPayload = JsonConvert.SerializeObject(payload),
                    };
                    var messageJson = JsonConvert.SerializeObject(pipeMessage);
                    await writer.WriteLineAsync(messageJson);
                    await writer.FlushAsync();
                }
            }
            catch (Exception ex)
            {
                // On failure, logs the event type and, when possible, the serialized payload
                // before the exception; a payload that cannot be serialized is logged as
                // unavailable.
                log.Info(string.Format(StringTable.PipeSendFailedFormat(), eventType));
                try 
                {                    
                    if (payload != null)
                    {
                        log.Info(StringTable.PipePayloadPrefix() + JsonConvert.SerializeObject(payload));
                    }                    
                }
                catch(Exception)
                {
                    log.Info(StringTable.PipePayloadUnavailableText());
                }
                log.Error(StringTable.PipeMessageErrorText(), ex);
            }
        }
        /// <summary>
        /// Clearing isRunning first makes the read loop exit at its next condition check; the call
        /// then blocks for 500 ms before disposing the writer and pipe under syncRoot. Disposal
        /// errors are swallowed, so a repeated call does no harm.
        /// </summary>
        public void Shutdown()
        {
            isRunning = false;
            System.Threading.Thread.Sleep(500);
            lock (syncRoot)
            {
                try
                {
                    writer?.Dispose();
                }
                catch { }
                try
                {
                    pipe?.Dispose();
                }
                catch { }
                writer = null;
                pipe = null;
            }
            System.Threading.Interlocked.CompareExchange(ref instance, null, this);
        }
        public void Dispose()
        {
            this.Shutdown();
        }
        private bool isRunning = true;
        /// <summary>
        /// Guards the assignment and disposal of writer and pipe across the reading task and
        /// Shutdown.
        /// </summary>
        private readonly object syncRoot = new object();
        /// <summary>
        /// The attach and launch paths both end in the same ReadPipeAsync, so the connection,
        /// reading and cleanup behave the same way either way.
        /// </summary>
        private async Task ConnectToRunningWorkerAsync()
        {
            await ReadPipeAsync();
        }
        private async Task ConnectToStartedWorkerAsync()
        {
            await ReadPipeAsync();
        }
    }
}
