using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace DbRepair
{
    /// <summary>
    /// Runs the Jet compaction utility (JETCOMP.exe beside the program) over a database file and
    /// waits for it; the token stops it. The utility writes the compacted copy, which then replaces
    /// the file.
    /// </summary>
    public static class ProcessRunner
    {
        public static void Start(string filepath, string jetver, CancellationTokenSource src)
        {
            var compacted = filepath + ".compact";
            File.Delete(compacted);
            var psi = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JETCOMP.exe"),
                $"-src:\"{filepath}\" -dest:\"{compacted}\" -v{jetver}")
            {
                UseShellExecute = false,
                CreateNoWindow = true
            };
            using (var process = Process.Start(psi))
            {
                while (!process.WaitForExit(200))
                {
                    if (src.IsCancellationRequested)
                    {
                        process.Kill();
                        src.Token.ThrowIfCancellationRequested();
                    }
                }
                if (process.ExitCode != 0)
                {
                    throw new InvalidOperationException("JETCOMP exit code " + process.ExitCode);
                }
            }
            File.Copy(compacted, filepath, true);
            File.Delete(compacted);
        }
    }
}
