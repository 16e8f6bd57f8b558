/*
 * Routes progress tasks to a log4net logger through the Handler delegate, which is bound to
 * HandleEvent at construction.
 */
using log4net;
using App.Schema;

namespace App.Core2
{
    public class ReportLogger
    {
        public ILog Log;
        public EntryHandler Handler;
        public ReportLogger(ILog log)
        {
            Log = log;
            Handler = new EntryHandler(this.HandleEvent);
        }

        public ReportLogger()
        {
            Log = log4net.LogManager.GetLogger(this.GetType());
            Handler = new EntryHandler(this.HandleEvent);
        }

        public void HandleEvent(ResultArgs args)
        {
            // Args that are not a ProgressTask are ignored. InfoEvent goes to Info, and every
            // other task type, including FailEvent and StartEvent, goes to Error.
            ProgressTask task = args as ProgressTask;
            if (task != null) {
                if (task is global::App.Builders.InfoEvent) {
                    Log.Info(task.a());
                }
                else {
                    Log.Error(task.a());
                }
            }
        }
    }
}
