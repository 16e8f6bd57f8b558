/*
 * Lets a COM-visible host fetch letter tracking in the background and open documents or folders on
 * disk. StartTracking returns an id at once. A worker task then updates the shared Data record
 * from the tracking service, and a continuation passes the id and Data as JSON to the host, which
 * matches the result to its request by id. Data is one instance for all calls and is written from
 * the worker thread.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Mail.RPSS;
using System;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;
using Accounting;
using AmaCore;
using App.Resources;

namespace App.Mail.Tracking
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class MailTracker
    {
        private readonly ILetterTrackingService _controller;

        private IShellHost Host { get; set; }

        public readonly TrackingRecord Data;

        readonly log4net.ILog Log = LogManager.GetLogger(typeof(MailTracker));

        public MailTracker(ILetterTrackingService controller, IShellHost host, TrackingRecord data = null)
        {
            _controller = controller;
            Host = host;
            // A missing record is replaced by an empty one, so Data is never null for the worker
            // or the serializer.
            Data = data ?? new TrackingRecord();
        }

        public string SerializeInfo()
        {
            return JsonConvert.SerializeObject(Data);
        }

		public void OpenDocument(string path)
		{
			string directoryName = Path.GetDirectoryName(path);
			// If the directory is missing, nothing opens; if the directory exists but the file
			// does not, the directory itself opens instead.
			if (Directory.Exists(directoryName))
			{
				if (File.Exists(path))
				{
					Process.Start(StringTable.BNG(), StringTable.CrZ() + path + StringTable.nz());
				}
				else
				{
					Process.Start(directoryName);
				}
			}
		}

		public void OpenFile(string path)
        {
            if (File.Exists(path))
            {
                Process.Start(path);
            }
        }

        public string StartTracking(string filePath)
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                // A null controller gives a null result, which falls into the error branch below.
                var result = _controller?.GetTracking(filePath);
                if (result != null && result.IsOK)
                {
                    Data.Status = result.DeliveryStatus;
                    Data.TrackNumber = result.TrackNumber;
                    Data.UpdatedAt = DateTime.Now;
                    if (result.RussianPostSended.HasValue)
                    {
                        Data.PostSendedAt = result.RussianPostSended.Value;
                    }
                }
                else
                {
                    Data.Status = LetterTracking.Status.SendError;
                    var error = result == null || string.IsNullOrEmpty(result.Message)
                        ? StringTable.EFf()
                        : result.Message;
                    Host?.A(new Action(() =>
                    {
                        MessageDisplay.ShowError(Host?.A(), error);
                    }));
                    Log.Error(StringTable.EFG() + error + StringTable.nz());
                }
            }).ContinueWith(task =>
            {
                // Runs after the worker ends, whether it succeeded or threw, so the host gets the
                // record, including a SendError status, on every call.
                var dataJSON = JsonConvert.SerializeObject(Data).Replace(StringTable.MU(), StringTable.nw());
                Host?.A(StringTable.CIg(), new object[] { id.ToString(), dataJSON });
            });

            return id.ToString();
        }
    }
}
