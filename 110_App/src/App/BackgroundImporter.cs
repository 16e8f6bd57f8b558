/*
 * Runs a transform on a string in a worker thread, reporting progress on a 20-step scale. Start
 * stores the payload, sets up progress and creates the thread. RunTransform writes the payload as
 * UTF-8 to a temporary file and passes the helper's result to the transform. It then hands the
 * output to the callback and sets the final state.
 */
using System;
using System.Text;
using System.Threading;
using AmaCore;
using App.Resources;

namespace App
{
    namespace Records
    {
        public class BackgroundImporter : global::App.Core2.ReportWorker
        {
            private readonly BackgroundImporter.TransformFunc transform;

            private readonly BackgroundImporter.ResultCallback callback;

            private string payload;

            public BackgroundImporter(BackgroundImporter.TransformFunc transform, BackgroundImporter.ResultCallback callback)
            {
                this.transform = transform;
                this.callback = callback;
            }

            public void Start(string data)
            {
                this.Progress.ShowElapsed = true;
                this.Progress.ShowRemaining = true;
                this.Progress.SetMaximum(20);
                this.Progress.SetValue(0);
                this.Progress.CanCancel = false;
                this.payload = data;
                this.WorkThread = new Thread(new ThreadStart(this.RunTransform));
                // The thread is only created above, not started in this method; the base
                // ReadLastSequence call follows the setup.
                base.ReadLastSequence();
            }

            private void RunTransform()
            {
                // With no transform the method returns at once, leaving progress at 0 and the
                // state unchanged.
                if (transform == null)
                {
                    return;
                }
                string result = this.transform(CommonHelpers.WriteBytesToFile(Encoding.UTF8.GetBytes(this.payload), StringTable.TempFileName()));
                this.Progress.SetValue(10);
                if (this.callback != null)
                {
                    this.callback(result);
                }
                // Progress ends at 19 of 20, and the state goes to Level4.
                this.Progress.SetValue(19);
                this.Progress.SetState(global::App.Core2.Priority.Level4);
            }

            public delegate string TransformFunc(string p0);

            public delegate void ResultCallback(string p0);
        }
    }
}
