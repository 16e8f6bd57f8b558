/*
 * Base for objects exposed to a web page through COM; the page calls their methods to drive a
 * form. View must be set before CloseAsync, or any handler that touches the form, is called. The
 * GetHandledTask overloads run work on the thread pool and attach a continuation that logs a fault
 * through log4net, tagged with the caller's member name. The logging and the returned task are
 * independent of each other, so an awaiting caller still observes the exception.
 */
using qualavik.obledor.Core.Forms;
using log4net;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading.Tasks;

namespace qualavik.obledor.Forms
{
    [ComVisible(true)]
    public abstract class BaseWebExternal : IWebExternal
    {
        protected ILog _log = LogManager.GetLogger(typeof(BaseWebExternal));
        public IWebForm View { get; set; }

        public abstract Task<string> GetContentAsync();

        public async void CloseAsync()
        {
            // Close goes through View.Invoke so the form is closed on its own UI thread and not on
            // the pool thread that Task.Run uses.
            await Task.Run(() => View.Invoke(new Action(() =>
            {
                View.Close();
            })));
        }

        public abstract void SaveAsync(string dataJSON);

        public async void LogErrorAsync(string message)
        {
            await Task.Run(() => _log.Error(message));
        }

        public async void LogDebugAsync(string message)
        {
            await Task.Run(() => _log.Debug(message));
        }

        protected async Task GetHandledTask(Action action, [CallerMemberName] string callerName = null)
        {
            // The logging continuation is attached before the await; the exception itself still
            // reaches whoever awaits this task.
            var task = Task.Run(action);
            HandleErrorTask(task, callerName);
            await task;
        }

        protected async Task<T> GetHandledTask<T>(Func<T> func, [CallerMemberName] string callerName = null)
        {
            var task = Task.Run(func);
            HandleErrorTask(task, callerName);
            return await task;
        }

        /// <summary>
        /// Unlike the delegate overloads, this one does not rethrow the task's exception; it only
        /// waits for the logging continuation to run.
        /// </summary>
        protected async Task GetHandledTask(Task task, [CallerMemberName] string callerName = null)
        {
            await HandleErrorTask(task, callerName);
        }

        private async Task HandleErrorTask(Task task, string callerName)
        {
            // The continuation only logs. It reports the exception message with callerName, which
            // the CallerMemberName attribute fills with the public method that made the call.
            await task.ContinueWith(async r =>
            {
                if (r.IsFaulted)
                {
                    LogErrorAsync($"Вызов метода {callerName} завершился ошибкой: {r.Exception.Message}");
                }
            });
        }
    }
}
