/*
 * Copies log and text files into the output folder and records the name of each file it copies in
 * CopyLogs.txt. Every file in a fixed subfolder of APPDATA is copied under the prefix _APPDATA_.
 * From the installation folder given by AppPaths.amapath, only .txt and .log files are copied,
 * under the prefix _INSTALLROOT_. The file ama.log is routed through CopyLogFile, which keeps at
 * most its last megabyte.
 */
namespace Reporting
{
    using System;
    using System.IO;
    using Configuration;
    using log4net;
    using Tasks;

    /// <summary>
    /// Application log
    /// </summary>
    public class CopyLogsReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(CopyLogsReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="CopyLogsReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public CopyLogsReport(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// Копирование
        /// </summary>
        /// <param name="source">The source file.</param>
        /// <param name="prefix">The prefix of the copy.</param>
        private void CopyLogFile(string source, string prefix)
        {
            string f = Path.GetFileName(source);
            string path = Path.Combine(this.OutputDirectory, prefix + f);

            // FileShare.ReadWrite allows the file to be opened while another process still holds
            // it open for writing.
            Stream file = new FileStream(source, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

            // D is 1 MiB, or 1,048,576 bytes. Smaller files are copied whole, while larger ones
            // keep only their tail. For a 3,000,000-byte file the reader seeks to 1,951,424, and
            // the last 1,048,576 bytes are written to the copy.
            const int D = 1048576;
            if (file.Length < D)
            {
                File.Copy(source, path);
            }
            else
            {
                using (StreamReader sr = new StreamReader(file, System.Text.Encoding.Default))
                {
                    using (StreamWriter sw = new StreamWriter(File.Create(path), System.Text.Encoding.Default))
                    {
                        // Seeking the base stream works here because the reader has not read
                        // anything yet, so no buffered data is skipped or reused.
                        sr.BaseStream.Seek(file.Length - D, SeekOrigin.Begin);
                        sw.WriteLine(sr.ReadToEnd());
                    }
                }
            }
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            // Копируем файлы в папку с результатами.
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "CopyLogs.txt"), false, System.Text.Encoding.UTF8))
                {
                    // линк на папку AMA по умолчанию (APPDATA)
                    string s1 = Environment.GetEnvironmentVariable("APPDATA");
                    // APPDATA is read from the environment, so the source folder follows the
                    // current user's profile.
                    string appDataAmaDir = Path.Combine(s1, @"EvvoTo\AMA");

                    // копирование файлов AMA из APPDATA
                    string[] appDataFiles = Directory.GetFiles(appDataAmaDir);
                    foreach (string s in appDataFiles)
                    {
                        string fileName = Path.GetFileName(s);
                        fs.WriteLine("copy " + fileName);
                        // string.Compare is case-sensitive here, so only a file named exactly
                        // ama.log gets the tail copy. Every other file is copied whole,
                        // overwriting any earlier copy.
                        if (string.Compare(Path.GetFileName(s), "ama.log") == 0)
                        {
                            this.CopyLogFile(s, "_APPDATA_");
                        }
                        else
                        {
                            File.Copy(s, Path.Combine(this.OutputDirectory, "_APPDATA_" + fileName), true);
                        }
                    }

                    // папка установки AMA
                    AppPaths ap = new AppPaths();
                    string amapath = ap.amapath;

                    string[] installFiles = Directory.GetFiles(amapath);
                    foreach (string s in installFiles)
                    {
                        // Only .txt and .log extensions reach the copy, and every other file is
                        // skipped through continue. ToLower makes the match case-insensitive, so
                        // README.TXT is copied while setup.exe is not.
                        switch (Path.GetExtension(s).ToLower())
                        {
                            case ".txt":
                            case ".log":
                                break;
                            default:
                                continue;
                        }

                        string fileName = Path.GetFileName(s);
                        fs.WriteLine("copy " + fileName);
                        File.Copy(s, Path.Combine(this.OutputDirectory, "_INSTALLROOT_" + fileName), true);
                    }
                }
            }
            catch (Exception e)
            {
                // An exception, such as a missing APPDATA subfolder or installation folder, is
                // logged and stops all remaining copies.
                this.Log.Error(e);
            }
        }
    }
}
