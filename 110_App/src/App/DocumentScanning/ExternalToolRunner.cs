/*
 * Runs external command-line tools as hidden child processes and turns the result into log files
 * and exceptions. The restore and upload methods pass server, port, user and database as
 * arguments, and the tools folder and password as environment variables. They stream each stderr
 * line into a timestamped log in the user folder and wait for exit. On a nonzero exit code they
 * read the error lines back from that log into the thrown message. RunAndCaptureMatch instead
 * reads stdout and returns the first version-pattern match. Each run overwrites the process,
 * reader and writer fields.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using AmaCore;
using App.Resources;

namespace App.DocumentScanning
{
    /// <summary>
    /// Инструменты для работы с Postgres через консоль
    /// </summary>
    public class ExternalToolRunner
    {
        /// <summary>
        /// Запущенный процесс
        /// </summary>
        private Process process;
        /// <summary>
        /// Поток чтения
        /// </summary>
        private StreamReader outputReader;
        /// <summary>
        /// Поток записи
        /// </summary>
        private StreamWriter logWriter;

        #region Публичные методы
        /// <summary>
        /// Событие получения пути к лог-файлу
        /// </summary>
        public event EventHandler<MessageEventArgs> LogFileCreated = (sender, e) => { };

        /// <summary>
        /// Запустить скрипт восстановления базы данных из backup
        /// </summary>
        public void Execute(string backupPath, string server, string port, string dbName, string username,
            string pgToolsFolder, string restoreFolder)
        {
            // Each call replaces the process field, so one instance holds one run at a time.
            process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true;
            startInfo.WorkingDirectory = restoreFolder;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, StringTable.RestoreToolFileName());
            startInfo.Arguments = string.Format(StringTable.RestoreArgumentsFormat(), server, port, username, backupPath, dbName);
            // The tools-folder variable is added only if the inherited environment lacks it, so an
            // existing value takes precedence over pgToolsFolder.
            if (!startInfo.EnvironmentVariables.ContainsKey
                (StringTable.PgBinVariable())) startInfo.EnvironmentVariables.Add(StringTable.PgBinVariable(), pgToolsFolder);
            startInfo.EnvironmentVariables.Add(StringTable.PgPasswordVariable(), StringTable.PgPasswordValue());
            startInfo.StandardErrorEncoding = Encoding.UTF8;
            // Shell execution must be off for standard-error redirection to work.
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardError = true;            
            process.StartInfo = startInfo;
            process.EnableRaisingEvents = true;

            // The user folder is created before the log is opened; the timestamp in the name keeps
            // apart logs from runs made at different times.
            if (!Directory.Exists(AppConfig.Instance().DefaultUserFolder)) Directory.CreateDirectory(AppConfig.Instance().DefaultUserFolder);
            string fileName = StringTable.RestoreLogFileNameFormat();
            string logFileName = string.Format(fileName, DateTime.Now.ToString(StringTable.LogTimestampFormat()));
            string logFile = Path.Combine(AppConfig.Instance().DefaultUserFolder, logFileName);
            // Subscribers receive the path before the file is created.
            LogFileCreated(this, new MessageEventArgs(logFile));
            // The log is overwritten, not appended, and is written as UTF-8.
            logWriter = new StreamWriter(logFile, false, Encoding.UTF8);

            // The handler is attached before Start, and asynchronous line reading begins only
            // after Start; each stderr line then arrives in OnErrorDataReceived.
            process.ErrorDataReceived += OnErrorDataReceived;
            process.Start();
            process.BeginErrorReadLine();
            // Blocks with no timeout; the parameterless WaitForExit also waits for the
            // asynchronous stderr reading to drain, so no line arrives after the writer closes
            // below.
            process.WaitForExit();
            // ExitCode is read before Close, which releases the process information it comes from.
            int exitCode = process.ExitCode;
            process.Close();
            process.Dispose();
            logWriter.Close();
            logWriter.Dispose();
            // Clearing the field makes any later stderr callback skip writing.
            logWriter = null;
            if (exitCode != 0)
            {
                // The log is reread only after the writer is closed, so every line written has
                // been flushed to the file.
                string errorMessage = getErrorsFromLogFile(logFile);                
                // The text is passed through code page 1251 before it goes into the exception
                // message.
                errorMessage = ConvertToCp1251(errorMessage, Encoding.UTF8);
                errorMessage = string.Format(
                    StringTable.RestoreErrorFormat(), errorMessage);
                throw new Exception(errorMessage); 
            }
        }

        /// <summary>
        /// Same run as Execute, except that the caller may supply the log path; the user folder is
        /// created only when the default path is built.
        /// </summary>
        public void ExecuteWithOutputPath(string backupPath, string server, string port, string dbName, string username,
            string pgToolsFolder, string restoreFolder, string logFile = null)
        {
            process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true;
            startInfo.WorkingDirectory = restoreFolder;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, StringTable.RestoreToolFileName());
            startInfo.Arguments = string.Format(StringTable.RestoreArgumentsFormat(), server, port, username, backupPath, dbName);
            if (!startInfo.EnvironmentVariables.ContainsKey
                (StringTable.PgBinVariable())) startInfo.EnvironmentVariables.Add(StringTable.PgBinVariable(), pgToolsFolder);
            startInfo.EnvironmentVariables.Add(StringTable.PgPasswordVariable(), StringTable.PgPasswordValue());
            startInfo.StandardErrorEncoding = Encoding.UTF8;
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardError = true;
            process.StartInfo = startInfo;
            process.EnableRaisingEvents = true;

            if (logFile == null)
            {
                if (!Directory.Exists(AppConfig.Instance().DefaultUserFolder)) Directory.CreateDirectory(AppConfig.Instance().DefaultUserFolder);
                // Uses the same timestamped naming that Execute builds inline.
                logFile = BuildLogFilePath();
            }
            
            LogFileCreated(this, new MessageEventArgs(logFile));
            logWriter = new StreamWriter(logFile, false, Encoding.UTF8);

            process.ErrorDataReceived += OnErrorDataReceived;
            process.Start();
            process.BeginErrorReadLine();
            process.WaitForExit();
            int exitCode = process.ExitCode;
            process.Close();
            process.Dispose();
            logWriter.Close();
            logWriter.Dispose();
            logWriter = null;
            if (exitCode != 0)
            {
                string errorMessage = getErrorsFromLogFile(logFile);
                errorMessage = ConvertToCp1251(errorMessage, Encoding.UTF8);
                errorMessage = string.Format(
                    StringTable.RestoreErrorFormat(), errorMessage);
                throw new Exception(errorMessage);
            }
        }

        /// <summary>
        /// Сгенерировать файл лога
        /// </summary>
        private static string BuildLogFilePath()
        {
            return Path.Combine(AppConfig.Instance().DefaultUserFolder, BuildLogFileName());
        }

        /// <summary>
        /// Сгенерировать имя файла лога
        /// </summary>
        private static string BuildLogFileName()
        {
            return string.Format(StringTable.RestoreLogFileNameFormat(), DateTime.Now.ToString(StringTable.LogTimestampFormat()));
        }

        /// <summary>
        /// Получить версию postgres из postgres.exe
        /// </summary>
        public string RunAndCaptureMatch(string exePath)
        {
            // A missing executable throws FileNotFoundException before any process is started.
            if (!File.Exists(exePath)) throw new FileNotFoundException();
            process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true;
            startInfo.WorkingDirectory = Path.GetDirectoryName(exePath);
            startInfo.FileName = exePath;
            string tempPath = Path.GetTempFileName();
            startInfo.Arguments = StringTable.VersionArgument();
            startInfo.UseShellExecute = false;
            process.StartInfo = startInfo;
            process.EnableRaisingEvents = true;
            // Set after StartInfo is assigned, but the property holds the same object, so the
            // redirect still applies when Start runs.
            startInfo.RedirectStandardOutput = true;
            process.Start();
            outputReader = process.StandardOutput;
            process.WaitForExit();
            int exitCode = process.ExitCode;
            process.Close();
            process.Dispose();
            // A nonzero exit code throws with the code appended to the message.
            if (exitCode != 0) throw new Exception(
                StringTable.ProcessExitCodeError() + exitCode.ToString());
            string input = string.Empty;
            using (StreamReader sr = outputReader)
            {
                input = sr.ReadToEnd();
            }
            outputReader = null;


            string pattern = StringTable.VersionPattern();

            // Only the first match of VersionPattern is returned; no match gives an empty string
            // and the exception below.
            string version = System.Text.RegularExpressions.Regex.Match(
                input, pattern).Value;
            if (!string.IsNullOrEmpty(version)) return version;
            else throw new Exception(StringTable.VersionNotFoundError());
        }

        /// <summary>
        /// Запустить файл выгрузки данных из БД
        /// </summary>
        public void ExecuteWithEnvironment(string backupPath, string server, string port, string dbName, string username,
            string pgToolsFolder, string dataUnloadFolder)
        {
            // Runs the upload tool; its argument format gets the database name before backupPath,
            // the reverse of the restore format.
            process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true;
            startInfo.WorkingDirectory = dataUnloadFolder;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, StringTable.UploadToolFileName());
            startInfo.Arguments = string.Format(StringTable.UploadArgumentsFormat(), server, port, username, dbName, backupPath);
            if (!startInfo.EnvironmentVariables.ContainsKey
                (StringTable.PgBinVariable())) startInfo.EnvironmentVariables.Add(StringTable.PgBinVariable(), pgToolsFolder);
            startInfo.EnvironmentVariables.Add(StringTable.PgPasswordVariable(), StringTable.PgPasswordValue());
            startInfo.StandardErrorEncoding = Encoding.UTF8;
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardError = true;
            if (!Directory.Exists(AppConfig.Instance().DefaultUserFolder)) Directory.CreateDirectory(AppConfig.Instance().DefaultUserFolder);
            string fileName = StringTable.UploadLogFileNameFormat();
            string logFileName = string.Format(fileName, DateTime.Now.ToString(StringTable.LogTimestampFormat()));
            string logFile = Path.Combine(AppConfig.Instance().DefaultUserFolder, logFileName);
            LogFileCreated(this, new MessageEventArgs(logFile));
            // This writer uses StreamWriter's default UTF-8 without a byte order mark, unlike the
            // restore methods, which pass Encoding.UTF8 and so write one.
            logWriter = new StreamWriter(logFile, false);
            process.StartInfo = startInfo;
            process.EnableRaisingEvents = true;
            process.ErrorDataReceived += OnErrorDataReceived;
            process.Start();
            process.BeginErrorReadLine();
            process.WaitForExit();
            int exitCode = process.ExitCode;
            process.Close();
            process.Dispose();
            logWriter.Close();
            logWriter.Dispose();
            logWriter = null;
            if (exitCode != 0)
            {
                string errorMessage = getErrorsFromLogFile(logFile);
                errorMessage = ConvertToCp1251(errorMessage, Encoding.UTF8);
                // Unlike in the restore methods, the upload error text also goes through
                // MessageFormatter before formatting.
                errorMessage = parseError(errorMessage);
                errorMessage = string.Format(
                    StringTable.UploadErrorFormat(), errorMessage);
                throw new Exception(errorMessage);
            }
        }
        #endregion

        #region Приватные методы
        /// <summary>
        /// Получить список файлов с ошибками из лога
        /// </summary>
        private string getErrorsFromLogFile(string filePath)
        {
            // Collects each line containing LogFileErrorMarker together with the line right after
            // it, plus any other line containing LogErrorMarker. For lines F, x, y, E, where F has
            // the file marker and E the error marker, the result is F, x, E. An empty log gives an
            // empty string.
            StringBuilder sb = new StringBuilder();
            using (StreamReader reader = new StreamReader(filePath))
            {
                // Marks that the previous line carried LogFileErrorMarker, so the next line is
                // kept whatever it contains.
                bool hasFileError = false;

                while (!reader.EndOfStream)
                {
                    string row = reader.ReadLine();
                    if (row.Contains(StringTable.LogFileErrorMarker()))
                    {
                        hasFileError = true;
                        sb.AppendLine(row);
                    }
                    else if (hasFileError)
                    {
                        hasFileError = false;
                        sb.AppendLine(row);
                    }
                    else if (!hasFileError && row.Contains(StringTable.LogErrorMarker()))
                    {
                        sb.AppendLine(row);
                    }
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Конвертировать в новую кодировку
        /// </summary>
        private string ConvertToCp1251(string text, Encoding sourceEncoding)
        {
            // Encodes to bytes, converts them to code page 1251 and decodes them back, so Cyrillic
            // text survives and characters 1251 cannot represent come back as the encoding's
            // fallback characters.
            byte[] originalBytes = sourceEncoding.GetBytes(text);
            byte[] targetBytes = Encoding.Convert(
                sourceEncoding, Encoding.GetEncoding(1251), originalBytes);
            return Encoding.GetEncoding(1251).GetString(targetBytes);
        }

        /// <summary>
        /// Получить текст ошибки
        /// </summary>
        private string parseError(string text)
        {
            // A new formatter is made for each call.
            MessageFormatter parser = new MessageFormatter();
            return parser.BuildErrorMessage(text);
        }
        #endregion

        #region Обработка событий
        /// <summary>
        /// Обработка ошибки
        /// </summary>
        void OnErrorDataReceived(object sendingProcess,
            DataReceivedEventArgs errLine)
        {
            // Data is null when the stream ends, which writes an empty line; callbacks after
            // logWriter is cleared are dropped.
            if (logWriter != null) logWriter.WriteLine(errLine.Data);
        }
        #endregion
    }
}
