using System;
using System.IO;
using System.Linq;
using System.Threading;
using App.Http;
using log4net;

namespace DbRepair
{
    /// <summary>
    /// The repair: checks the file and the disk, makes the backup, compacts a temporary copy with
    /// the Jet utility, reads the compaction errors and puts the repaired copy in place.
    /// "cancel" on the standard input (sent by the main program) or Cancel stops it.
    /// </summary>
    public class RepairJob
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(RepairJob));
        private readonly DatabaseRepairer repairer;
        private readonly string dbPath;
        private readonly string backupPath;

        public RepairJob(DatabaseRepairer repairer, string dbPath, string backupPath)
        {
            this.repairer = repairer;
            this.dbPath = dbPath;
            this.backupPath = backupPath;
        }

        public event Action<string> Message;

        public CancellationTokenSource Cancellation { get; } = new CancellationTokenSource();

        public CompactProcessExitCodes Result { get; private set; } = CompactProcessExitCodes.Unknown;

        public CompactProcessExitCodes Run()
        {
            var input = new Thread(() =>
            {
                if ((Console.In.ReadLine() ?? string.Empty).StartsWith("cancel")) { Cancellation.Cancel(); }
            }) { IsBackground = true };
            input.Start();
            try
            {
                Result = Repair();
            }
            catch (OperationCanceledException)
            {
                Result = CompactProcessExitCodes.FailByUser;
            }
            catch (Exception ex)
            {
                log.Error(ex);
                Message?.Invoke(ex.Message);
                Result = CompactProcessExitCodes.FailByError;
            }
            return Result;
        }

        private CompactProcessExitCodes Repair()
        {
            if (string.IsNullOrEmpty(dbPath) || !File.Exists(dbPath)) { return CompactProcessExitCodes.FailDbFileNotFound; }
            var version = repairer.DetectJetVersion(dbPath);
            if (version != JetVersion.Jet4) { return CompactProcessExitCodes.FailSupportOnlyJet4; }
            if (string.IsNullOrEmpty(backupPath) || File.Exists(backupPath)) { return CompactProcessExitCodes.FailBackupCreation; }
            var size = repairer.GetFileSize(dbPath);
            if (!repairer.HasEnoughDiskSpace(Path.GetFullPath(backupPath), size * 2)
                || !repairer.HasEnoughDiskSpace(Path.GetTempPath(), size * 2))
            {
                return CompactProcessExitCodes.FailNotEnoughDiskSpace;
            }
            try
            {
                File.Copy(dbPath, backupPath);
            }
            catch (IOException ex)
            {
                Message?.Invoke(ex.Message);
                return CompactProcessExitCodes.FailDbFileIsUsing;
            }
            Message?.Invoke(backupPath);
            var temp = repairer.CopyToTemp(dbPath);
            repairer.RunRepair(temp, ((int)version).ToString(), Cancellation);
            var errors = repairer.ReadCompactErrors(temp);
            if (errors.Any())
            {
                foreach (var error in errors) { Message?.Invoke(error.Table + ": " + error.Description); }
                return CompactProcessExitCodes.FailByCompactError;
            }
            File.Copy(temp, dbPath, true);
            return CompactProcessExitCodes.OK;
        }
    }
}
