using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Threading;

namespace OBVEVO.SharpUtils.Statistic
{
    /// <summary>
    /// While a long operation runs, appends a line about this process (time, memory, processor time,
    /// threads) to a CSV file every given number of minutes, and one more when it stops.
    /// </summary>
    public class StatisticHelper
    {
        private readonly string _path;
        private readonly TimeSpan _interval;
        private Timer _timer;

        public StatisticHelper(string path, int intervalInMinutes)
        {
            _path = path;
            _interval = TimeSpan.FromMinutes(intervalInMinutes);
        }

        public void Start()
        {
            if (!File.Exists(_path))
                File.AppendAllText(_path, "time;working_set_mb;private_mb;processor_seconds;threads" + Environment.NewLine);
            _timer = new Timer(_ => WriteSnapshot(), null, TimeSpan.Zero, _interval);
        }

        public void Stop()
        {
            _timer?.Dispose();
            _timer = null;
            WriteSnapshot();
        }

        private void WriteSnapshot()
        {
            using (var process = Process.GetCurrentProcess())
            {
                var line = string.Join(";", DateTime.Now.ToString("s", CultureInfo.InvariantCulture),
                    (process.WorkingSet64 / 1048576).ToString(CultureInfo.InvariantCulture),
                    (process.PrivateMemorySize64 / 1048576).ToString(CultureInfo.InvariantCulture),
                    process.TotalProcessorTime.TotalSeconds.ToString("0.0", CultureInfo.InvariantCulture),
                    process.Threads.Count.ToString(CultureInfo.InvariantCulture));
                lock (this) File.AppendAllText(_path, line + Environment.NewLine);
            }
        }
    }
}
