using App.DebtorContacts;
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace OBVEVO.Data.CS.PGBackup
{
    /// <summary>
    /// Класс для использования консольных утилит pg_dump и pg_restore
    /// для создания резервных копий базы данных
    /// и восстановления её из этих копий
    /// </summary>
    public class PGUtilsAPI
    {
        /// <summary>
        /// One field holds the running process for every call, so one instance should run only one
        /// utility at a time.
        /// </summary>
        private Process _process;
        private StreamReader _readerOut;
        /// <summary>
        /// Set only while a utility runs; the stderr handler writes only while it is non-null, so
        /// lines arriving after Close are dropped.
        /// </summary>
        private StreamWriter _utilLogWriter;

        /// <summary>
        /// Событие, срабатывающее, когда создан логфайл для консольной утилиты
        /// </summary>
        public event EventHandler<PGUtilsLogCreatedEventArgs> LogFileCreated = (sender, e) => { };

        /// <summary>
        /// Архивирование при помощи утилиты pg_dump
        /// </summary>
        /// <param name="filePath">Путь до файла, куда сохранится результат в виде архива базы данных</param>
        /// <param name="server"></param>
        /// <param name="port"></param>
        /// <param name="dbname"></param>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="backupUtilDir">Папка, в которой находится pg_dump.exe</param>
        public void Backup(
            string filePath,
            string server,
            string port,
            string dbname,
            string username,
            string password,
            string backupUtilDir)
        {
            // Runs pg_dump synchronously and writes its stderr to a timestamped log file; a
            // nonzero exit code becomes an exception carrying the error lines from that log.
            _process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();

            startInfo.CreateNoWindow = true; // делается невидимой. Нужно для работы в студии.
            startInfo.WorkingDirectory = backupUtilDir;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, @"pg_dump.exe");
            // Параметры командной строки:
            // h - server
            // U - username
            // f - каталог или файл для экспорта базы данных
            // F - тип архива дампа
            // b - экспорт больших объектов.
            startInfo.Arguments = $"-h {QuoteArgument(server)} -p {QuoteArgument(port)} -U {QuoteArgument(username)} -Fc -b --verbose -f {QuoteArgument(filePath)} {QuoteArgument(dbname)}";

            // A fresh ProcessStartInfo copies the parent's environment, so a PGPASSWORD set there
            // wins over the password argument.
            if (!startInfo.EnvironmentVariables.ContainsKey("PGPASSWORD"))
            {
                // Добавляем записи в переменные окружения процесса pg_dump.exe
                // Пароль нужно передевать только через переменные окружения (environment variables)
                // чтобы не раскрыть пароль в открытом тексте
                startInfo.EnvironmentVariables.Add("PGPASSWORD", password);
            }

            // The utility is told to talk UTF-8 and stderr is decoded as UTF-8; the log writer
            // uses UTF-8 too, so the three must change together.
            startInfo.EnvironmentVariables.Add("PGCLIENTENCODING", "UTF-8");
            startInfo.StandardErrorEncoding = Encoding.UTF8;

            // Stream redirection requires UseShellExecute to be false.
            startInfo.UseShellExecute = false;
            // Перенаправляем поток ошибок, чтобы записывать его в лог
            startInfo.RedirectStandardError = true;

            _process.StartInfo = startInfo;
            _process.EnableRaisingEvents = true;

            // Logs go to the configured folder, which is created on first use.
            if (!Directory.Exists(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder))
            {
                Directory.CreateDirectory(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder);
            }

            // Names are per second, so two runs in the same second overwrite one log because the
            // writer opens with append false.
            string logFileName = $"pg_dump_{DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss")}.log";
            string logPath = Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder, logFileName);

            // The event fires before the file is created, so handlers get only the path and must
            // not open the file.
            LogFileCreated.Invoke(this, new PGUtilsLogCreatedEventArgs(logPath));
            _utilLogWriter = new StreamWriter(logPath, false, Encoding.UTF8);
            _process.ErrorDataReceived += DoBackupProcess_ErrorDataReceived;

            _process.Start();
            // Async reading of stderr must start before WaitForExit, or a full pipe could stall
            // the utility and the wait would never end.
            _process.BeginErrorReadLine();
            _process.WaitForExit();
            int exitCode = _process.ExitCode;
            // The writer is closed only after the process is closed, so stderr lines still in
            // flight are written first.
            _process.Close();
            _process.Dispose();
            _utilLogWriter.Close();
            _utilLogWriter.Dispose();
            _utilLogWriter = null;

            // On failure, only the error lines from the log go into the exception message, not the
            // whole verbose output.
            if (exitCode != 0)
            {
                // Нужно пройтись по файлу журнала, найти сообщение об ошибке и прикрепить к рабочему окну
                string extractedLog = ExtractErrorPartFromLog(logPath);
                extractedLog = Get1251Fromoem866(extractedLog, Encoding.UTF8);
                extractedLog = string.Format("Произошла ошибка при создании резервной копии базы данных.\r\n\r\n{0}", extractedLog);
                throw new Exception(extractedLog);
            }
        }

        /// <summary>
        /// Produces the same pg_dump_ name pattern as the first Backup overload, under the
        /// configured log folder.
        /// </summary>
        private static string GenerateLogFilePath()
        {
            return Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder, GenerateLogFileName());
        }

        private static string GenerateLogFileName()
        {
            return $"pg_dump_{DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss")}.log";
        }

        /// <summary>
        /// Заключает значение аргумента командной строки в кавычки, экранируя вложенные кавычки
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static string QuoteArgument(string value)
        {
            // Wraps the value in double quotes and turns each inner quote into backslash-quote;
            // null becomes an empty quoted argument.
            return "\"" + (value ?? string.Empty).Replace("\"", "\\\"") + "\"";
        }

        /// <summary>
        /// Архивирование при помощи утилиты pg_dump
        /// </summary>
        /// <param name="filePath">Путь до файла, куда сохранится результат в виде архива базы данных</param>
        /// <param name="server"></param>
        /// <param name="port"></param>
        /// <param name="dbname"></param>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="backupUtilDir">Папка, в которой находится pg_dump.exe</param>
        /// <param name="backupLogPath">Путь для файла с логом</param>
        public void Backup(
            string filePath,
            string server,
            string port,
            string dbname,
            string username,
            string password,
            string backupUtilDir,
            string backupLogPath = null
            )
        {
            // Same as the overload above, except that a caller-given log path is used as is and
            // the log folder is then neither checked nor created.
            _process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();

            startInfo.CreateNoWindow = true; // делается невидимой. Нужно для работы в студии.
            startInfo.WorkingDirectory = backupUtilDir;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, @"pg_dump.exe");
            // Параметры командной строки:
            // h - server
            // U - username
            // f - каталог или файл для экспорта базы данных
            // F - тип архива дампа
            // b - экспорт больших объектов.
            startInfo.Arguments = $"-h {QuoteArgument(server)} -p {QuoteArgument(port)} -U {QuoteArgument(username)} -Fc -b --verbose -f {QuoteArgument(filePath)} {QuoteArgument(dbname)}";

            if (!startInfo.EnvironmentVariables.ContainsKey("PGPASSWORD"))
            {
                // Добавляем записи в переменные окружения процесса pg_dump.exe
                // Пароль нужно передевать только через переменные окружения (environment variables)
                // чтобы не раскрыть пароль в открытом тексте
                startInfo.EnvironmentVariables.Add("PGPASSWORD", password);
            }

            startInfo.EnvironmentVariables.Add("PGCLIENTENCODING", "UTF-8");
            startInfo.StandardErrorEncoding = Encoding.UTF8;

            startInfo.UseShellExecute = false;
            // Перенаправляем поток ошибок, чтобы записывать его в лог
            startInfo.RedirectStandardError = true;

            _process.StartInfo = startInfo;
            _process.EnableRaisingEvents = true;

            // Only the generated path is guaranteed a folder; a caller-given path must already
            // point into an existing folder.
            if (backupLogPath == null)
            {
                if (!Directory.Exists(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder))
                {
                    Directory.CreateDirectory(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder);
                }

                backupLogPath = GenerateLogFilePath();
            }

            LogFileCreated.Invoke(this, new PGUtilsLogCreatedEventArgs(backupLogPath));
            _utilLogWriter = new StreamWriter(backupLogPath, false, Encoding.UTF8);
            _process.ErrorDataReceived += DoBackupProcess_ErrorDataReceived;
            _process.Start();
            _process.BeginErrorReadLine();
            _process.WaitForExit();
            int exitCode = _process.ExitCode;
            _process.Close();
            _process.Dispose();
            _utilLogWriter.Close();
            _utilLogWriter.Dispose();
            _utilLogWriter = null;

            if (exitCode != 0)
            {
                // Нужно пройтись по файлу журнала, найти сообщение об ошибке и прикрепить к рабочему окну
                string extractedLog = ExtractErrorPartFromLog(backupLogPath);
                extractedLog = Get1251Fromoem866(extractedLog, Encoding.UTF8);
                extractedLog = string.Format("Произошла ошибка при создании резервной копии базы данных.\r\n\r\n{0}", extractedLog);
                throw new Exception(extractedLog);
            }
        }

        /// <summary>
        /// Версия консольной утилиты, например, 8.3
        /// </summary>
        /// <returns></returns>
        public string GetUtilVersion(string utilPath)
        {
            // Fails early with FileNotFoundException, before any process is started.
            if (!File.Exists(utilPath))
                throw new FileNotFoundException();

            _process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true; // делается невидимой. Нужно для работы в студии.
            startInfo.WorkingDirectory = Path.GetDirectoryName(utilPath);
            startInfo.FileName = utilPath;
            // This call creates an empty temp file on disk and nothing here removes it.
            var filePath = Path.GetTempFileName();
            startInfo.Arguments = $@"-V";

            startInfo.UseShellExecute = false;
            _process.StartInfo = startInfo;
            _process.EnableRaisingEvents = true;
            // Перенаправляем выходной поток в канал pg_dump, чтобы был возможен захват
            startInfo.RedirectStandardOutput = true;

            // Output is read only after exit; output bigger than the pipe buffer could stall the
            // wait, and the short -V line fits.
            _process.Start();
            _readerOut = _process.StandardOutput;

            _process.WaitForExit();
            int exitCode = _process.ExitCode;
            _process.Close();
            _process.Dispose();

            if (exitCode != 0)
            {
                throw new Exception("Произошла ошибка при получении версии утилиты: " + exitCode.ToString());
            }

            string outputString = string.Empty;

            // This reader remains usable after the process is closed, and disposing it here
            // releases the stream.
            using (StreamReader reader = _readerOut)
            {
                outputString = reader.ReadToEnd();
            }
            _readerOut = null;

            // The dot in the pattern is not escaped, so any character counts as a separator;
            // "pg_dump (PostgreSQL) 12.4" yields "12.4".
            var matchedString = Regex.Match(outputString, @"(\d+.)+\d+");
            string versionString = matchedString.Value;

            if (!String.IsNullOrEmpty(versionString))
            {
                return versionString;
            }

            throw new Exception("Произошла ошибка при получении версии утилиты");
        }

        public void Restore(string filePath, string server, string port, string dbname, string username, string password, string restoreUtilDir)
        {
            // Restores from a custom-format archive in one transaction (-1), dropping existing
            // objects first (-c, --if-exists) and stopping on the first error (-e).
            _process = new Process();
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.CreateNoWindow = true; // делается невидимой. Нужно для работы в студии.
            startInfo.WorkingDirectory = restoreUtilDir;
            startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, @"pg_restore.exe");

            startInfo.Arguments = $"-h {QuoteArgument(server)} -p {QuoteArgument(port)} -U {QuoteArgument(username)} -c -1 --if-exists -e --verbose -Fc -d {QuoteArgument(dbname)} {QuoteArgument(filePath)}";

            // Unlike Backup, the given password replaces any PGPASSWORD inherited from the
            // parent environment.
            startInfo.EnvironmentVariables["PGPASSWORD"] = password;
            startInfo.EnvironmentVariables.Add("PGCLIENTENCODING", "UTF-8");
            startInfo.StandardErrorEncoding = Encoding.UTF8;
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardError = true;

            if (!Directory.Exists(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder))
            {
                Directory.CreateDirectory(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder);
            }

            string logFileName = $"pg_restore_{DateTime.Now.ToString("dd_MM_yyyy_HH_mm_ss")}.log";
            string logPath = Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsLogFolder, logFileName);

            LogFileCreated.Invoke(this, new PGUtilsLogCreatedEventArgs(logPath));
            // No encoding is passed, and StreamWriter's default is UTF-8, which matches the stderr
            // encoding.
            _utilLogWriter = new StreamWriter(logPath, false);

            _process.StartInfo = startInfo;
            _process.EnableRaisingEvents = true;
            _process.ErrorDataReceived += DoBackupProcess_ErrorDataReceived;

            _process.Start();
            _process.BeginErrorReadLine();
            _process.WaitForExit();
            int exitCode = _process.ExitCode;
            _process.Close();
            _process.Dispose();
            _utilLogWriter.Close();
            _utilLogWriter.Dispose();
            _utilLogWriter = null;

            if (exitCode != 0)
            {
                string extractedLog = ExtractErrorPartFromLog(logPath);
                extractedLog = Get1251Fromoem866(extractedLog, Encoding.UTF8);
                // Only restore errors are passed through the translator; backup errors are shown
                // untranslated.
                extractedLog = DecodeMessage(extractedLog);
                extractedLog = string.Format("Произошла ошибка при восстановлении базы из резервной копии.\r\n\r\n{0}", extractedLog);
                throw new Exception(extractedLog);
            }
        }

        /// <summary>
        /// Keeps each line containing "error:" plus the one line after it, and also any "[archiver]
        /// unsupported version" line; if nothing matches, the result is an empty string.
        /// </summary>
        private string ExtractErrorPartFromLog(string LogPath)
        {
            StringBuilder strToReturn = new StringBuilder();
            using (StreamReader strREader = new StreamReader(LogPath))
            {
                bool errorFound = false;
                while (!strREader.EndOfStream)
                {
                    string line = strREader.ReadLine();

                    if (line.Contains("error:"))
                    {
                        errorFound = true;
                        strToReturn.AppendLine(line);
                    }
                    else if (errorFound)
                    {
                        errorFound = false;
                        strToReturn.AppendLine(line);
                    }
                    //  [archiver] unsupported version (1.13) in file header
                    else if (!errorFound && line.Contains("[archiver] unsupported version"))
                    {
                        strToReturn.AppendLine(line);
                    }
                }

            }

            return strToReturn.ToString();
        }

        /// <summary>
        /// Метод для преобразования текста из исходной кодировки в 1251
        /// </summary>
        /// <param name="text"></param>
        /// <param name="encSrc"></param>
        /// <returns></returns>
        private string Get1251Fromoem866(string text, Encoding encSrc)
        {
            // Characters that 1251 cannot represent become substitute characters in the result.
            Encoding windows1251 = Encoding.GetEncoding(1251);
            byte[] encBytes = encSrc.GetBytes(text);
            byte[] converted = Encoding.Convert(encSrc, windows1251, encBytes);
            return windows1251.GetString(converted);
        }

        /// <summary>
        /// Метод для раскодирования текста из кодировки, полученной после преобразования OEM 866 -> 1251 в нормальный кириллический текст
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        private string DecodeMessage(string text)
        {
            RestoreErrorTranslator messageDecoder = new RestoreErrorTranslator();
            return messageDecoder.Translate(text);
        }

        private void DoBackupProcess_ErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            // Stops lines that arrive after the log writer is closed from causing a null
            // dereference.
            if (null != _utilLogWriter)
            {
                // A null Data value signals the end of the stream and is written as an empty line.
                _utilLogWriter.WriteLine(e.Data);
            }
        }
    }
}
