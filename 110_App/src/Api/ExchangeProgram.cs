namespace Api
{
    using GARTARO.Domain;
    using App.CreditorDemands;
    using App.Data4;
    using App.Resources;
    using AmaCore;
    using AppointmentSync;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using log4net;
    using log4net.Appender;
    using log4net.Layout;
    using Newtonsoft.Json;
    using OBVEVO.DataExchange;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Threading;

    /// <summary>
    /// Console entry point: parses key=value arguments, opens the database, runs one exchange and
    /// returns an exit code. Only one instance runs at a time, enforced by a named mutex keyed on
    /// the title.
    /// </summary>
    internal class ExchangeProgram
    {
        #region Поля

        /// <summary>
        ///  Заголовок приложения.
        /// </summary>
        private const string APP_TITLE = "Помощник арбитражного управляющего  - Обмен данных";
        /// <summary>
        ///  Сигнал о завершении обмена.
        /// </summary>
        private static ManualResetEvent cancelEvent;
        /// <summary>
        ///  Логгер приложения.
        /// </summary>
        private static readonly ILog logger = LogManager.GetLogger(typeof(ExchangeProgram));
        /// <summary>
        ///  Каталог данных приложений пользователя.
        /// </summary>
        private static readonly string localApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        /// <summary>
        ///  Каталог сборки.
        /// </summary>
        private static readonly string localPath = Path.GetDirectoryName(typeof(ExchangeProgram).GetType().Assembly.Location);
        /// <summary>
        ///  Файл журнала. Read on use, so a name the string table cannot give fails inside Main's
        ///  error handling instead of in the type initializer.
        /// </summary>
        private static string logDirectory => Path.Combine(localApplicationData, StringTable.q());
        /// <summary>
        ///  Менеджер обмена.
        /// </summary>
        private static DataTransfer solver = null;
        /// <summary>
        ///  Поток мониторинга консольного ввода.
        /// </summary>
        private static Thread thrLogMonitor;
        /// <summary>
        ///  Параметры запуска.
        /// </summary>
        private static SessionParameters transferSettings;
        /// <summary>
        ///  Сигнал о готовности менеджера обмена принимать отмену.
        /// </summary>
        private static ManualResetEvent watiCancelInputEvent = new ManualResetEvent(false);

        #endregion

        #region Методы

        /// <summary>
        ///  Точка входа.
        /// </summary>
        private static int Main(string[] args)
        {
            // Stays Ok unless startup, the exchange setup or the mutex release throws; any caught
            // exception turns it into Error.
            ExitCode exitCode = ExitCode.Ok;
            // True only when this process created the named mutex; the finally block releases it
            // only in that case.
            bool createdNew = false;
            System.Threading.Mutex mtxThisAppSingleInstance = null;
            try
            {
                // изменим Title консоли
                Console.Title = APP_TITLE;
                // логируем
                InitializeLogger();
                // включить TLS 1.2
                EnableTLS12Protocol();
                // уникальность запуска именованный объект синхронизации
                mtxThisAppSingleInstance = new System.Threading.Mutex(false, APP_TITLE, out createdNew);
                // A second instance sees createdNew false and exits with Error before touching the
                // database or the log folder of the data root.
                if (!createdNew)
                {
                    // The format string has no placeholder, so APP_TITLE is not inserted into the
                    // message.
                    throw new Exception(string.Format("Приложение: \"DataTransfer_Console\" уже запущено!", APP_TITLE));
                }
                else
                {
                    // захватываем мьютекс блокируя любой повторный запуск приложения
                    mtxThisAppSingleInstance.WaitOne();
                }
                // запускаем процесс обмена
                StartDataTransfer(args);
            }
            catch (Exception excp)
            {
                // Every startup or exchange failure ends here: logged with the stack trace to the
                // file and printed to stderr with a timestamp.
                logger.Error(string.Format("Обработанное исключение: {0}", excp.Message), excp);
                WriteErrorWithTime(excp.Message);
                // задаем код ошибки
                exitCode = ExitCode.Error;
            }
            finally
            {
                // The release is guarded separately so a failure to release the mutex still yields
                // an exit code rather than an unhandled exception.
                try
                {
                    // освобождаем мьютекс
                    if (createdNew)
                    {
                        // ReleaseMutex must run on the thread that called WaitOne; Main does both,
                        // so the release happens on the owning thread.
                        mtxThisAppSingleInstance.ReleaseMutex();
                    }
                }
                catch (Exception ex)
                {
                    logger.Error(string.Format("Обработанное исключение: {0}", ex.Message), ex);
                    // задаем код ошибки
                    exitCode = ExitCode.Error;
                }
            }
            // конец работы приложения
            return (int)exitCode;
        }

        /// <summary>
        ///  Выводит ошибку с отметкой времени.
        /// </summary>
        private static void WriteErrorWithTime(string msg)
        {
            // The format and time pattern come from the string table; the message is the third
            // argument.
            try
            {
                Console.Error.WriteLine(StringTable.C(), DateTime.Now.ToString(StringTable.c()), msg);
            }
            catch (NotSupportedException)
            {
                // The format is a hidden string: the message is written without it.
                Console.Error.WriteLine(msg);
            }
        }

        /// <summary>
        /// Runs one exchange end to end and blocks until the manager reports completion. Arguments
        /// are parsed and checked first, so a bad command line fails before any connection is made.
        /// </summary>
        private static void StartDataTransfer(string[] args)
        {
            // Used only to echo the raw arguments, each quoted, in the parse error message.
            IEnumerable<string> _params;
            try
            {
                transferSettings = ArgsToArgumentsParse(args);
                ArgsValidation(transferSettings);
            }
            catch (Exception exc)
            {
                // Quoting each argument keeps the boundaries visible, e.g. a=1 and "b c" become
                // "a=1" "b c".
                _params = args.Select(new Func<string, string>((arg) => { return string.Format("\"{0}\"", arg); }));
                throw new Exception(string.Format("Ошибка при парсинге аргументов входных параметров: {0}", string.Join(" ", _params)), exc);
            }
            // запускаем поток Трекера консольного вывода
            thrLogMonitor = new Thread(new ParameterizedThreadStart(TraceSolverMessages));
            // устанавливаем режим фонового потока - при завершении основного потока завершаются фоновые потоки
            thrLogMonitor.IsBackground = true;
            // запускаем поток мониторинга сообщений
            thrLogMonitor.Start();
            // переносим параметры подключения в настройки приложения
            ApplyConnectionSettings(transferSettings);
            // The log file in the data root is deleted at start; if the delete fails because
            // another process holds it, the run stops with an error but the exit code stays Ok.
            if (IsLockError(AppConfig.Instance().DataRootFolder))
            {
                WriteErrorWithTime(StringTable.E());
                return;
            }
            // устанавливаем соединение с БД
            ConnectToDatabase();
            // Always true here, so the connection is closed after completion whenever it is still
            // open.
            bool closeConnection = true;
            // Must follow ConnectToDatabase, since the description is read from application
            // settings. TransferSettings must be non-null here, meaning the settings-file argument
            // is required.
            ReportUploader.GetInstance().Configure(transferSettings.TransferSettings.AMAVersion, transferSettings.TransferSettings.ContractNumber, SystemBO.GetSystemTableValue(StringTable.e(), null));
            // The user id comes from the settings file; when no row is found no current user is
            // set and the exchange still starts.
            UserDS users = UserBO.GetById(transferSettings.TransferSettings.UserId);
            if (users.User.Count > 0)
            {
                AccessInspector.Initialise(new User
                {
                    AccessLevel = users.User[0].accesslevel,
                    FullName = users.User[0].fullname,
                    Id = users.User[0].user_id,
                    Login = users.User[0].login,
                    Password = users.User[0].password,
                    Position = users.User[0].position
                });
            }
            // Handlers are attached before StartDataTransfer so no message or completion event is missed.
            DataTransfer manager = new DataTransfer(transferSettings.TransferSettings);
            manager.IsStartFromDataTransferConsole = true;
            // Stored statically so the console-input thread can send it a cancel request.
            solver = manager;
            manager.MessageSent += WriteConsoleMessage;
            manager.ErrorSent += WriteConsoleError;
            manager.DataTransferFinished += OnExchangeCompleted;
            // Must be created before StartDataTransfer, since OnExchangeCompleted may set it as soon as
            // the exchange finishes.
            cancelEvent = new ManualResetEvent(false);
            // запуск обмена
            manager.StartDataTransfer();
            // с этого момента запрос на отмену может быть передан менеджеру обмена
            watiCancelInputEvent.Set();
            // Blocks the main thread until OnExchangeCompleted signals; with one handle, index 0
            // is the only possible result.
            if (WaitHandle.WaitAny(new WaitHandle[] { cancelEvent }) == 0)
            {
                manager.MessageSent -= WriteConsoleMessage;
                manager.ErrorSent -= WriteConsoleError;
                if (closeConnection && DB.g_Connection != null && DB.g_Connection.State == ConnectionState.Open)
                {
                    DB.g_Connection.Close();
                    DB.g_Connection.Dispose();
                    // Forces collection after disposing the connection.
                    GC.Collect();
                }
            }
        }

        /// <summary>
        ///  Удаляет файл лога ошибок; возвращает true, если файл занят другим процессом.
        /// </summary>
        private static bool IsLockError(string path)
        {
            // The file name comes from the string table; a missing file is not an error.
            string logName = System.IO.Path.Combine(path, StringTable.F());
            if (File.Exists(logName))
            {
                try
                {
                    System.IO.File.Delete(logName);
                }
                catch
                {
                    // Any delete failure, not only a sharing violation, is reported as a lock.
                    return true;
                }
            }
            // Also returned when the file did not exist or was deleted.
            return false;
        }

        /// <summary>
        ///  Инициализация логировани.
        /// </summary>
        private static void InitializeLogger()
        {
            // Configures log4net in code: a size-rolled UTF-8 file in the user's roaming
            // application data plus an in-memory copy, at Info level and above.
            log4net.Repository.Hierarchy.Hierarchy hierarchy = (log4net.Repository.Hierarchy.Hierarchy)log4net.LogManager.GetRepository();

            PatternLayout patternLayout = new PatternLayout();
            patternLayout.ConversionPattern = "%date [%thread] [%level] %logger - %message%newline";
            patternLayout.ActivateOptions();

            // Keeps the current file plus five backups of up to 2 MB each, so at most about 12 MB
            // on disk.
            RollingFileAppender roller = new RollingFileAppender();
            roller.AppendToFile = true;
            roller.File = logDirectory;
            roller.Layout = patternLayout;
            roller.MaxSizeRollBackups = 5;
            roller.MaximumFileSize = "2MB";
            roller.RollingStyle = RollingFileAppender.RollingMode.Size;
            roller.StaticLogFileName = true;
            roller.ActivateOptions();
            // Encoding is set after the first ActivateOptions; the second ActivateOptions call
            // below applies it.
            roller.Encoding = Encoding.UTF8;
            hierarchy.Root.AddAppender(roller);

            roller.ActivateOptions();

            MemoryAppender memory = new MemoryAppender();
            memory.ActivateOptions();
            hierarchy.Root.AddAppender(memory);

            // Debug messages, such as those from LogForwarder, are dropped at this level.
            hierarchy.Root.Level = log4net.Core.Level.Info;
            hierarchy.Configured = true;
        }

        /// <summary>
        /// Allows TLS 1.1 and 1.2 for outgoing web requests and replaces the default protocol set.
        /// A platform that rejects the value only logs an error, and startup continues.
        /// </summary>
        private static void EnableTLS12Protocol()
        {
            try
            {
                // включить TLS 1.1 и TLS 1.2
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
            }
            catch (Exception exc)
            {
                // Logged and swallowed; startup continues with the default protocols.
                logger.Error("Ошибка в настоящее время релизованные протоколы безопасности недоступны.", exc);
            }
        }

        /// <summary>
        ///  Переносит параметры запуска в настройки приложения.
        /// </summary>
        private static void ApplyConnectionSettings(SessionParameters settings)
        {
            // A file database path takes precedence: when InputFile is set, the server parameters
            // are ignored even if they are present.
            if (!string.IsNullOrEmpty(settings.InputFile))
            {
                AppConfig.Instance().DatabasePath = settings.InputFile;
                AppConfig.Instance().DbType = StringTable.H();
            }
            else if (IsDataExists(settings))
            {
                // Only reached when IsDataExists is true, and ArgsValidation has then required
                // every field including IsActive, so .Value does not throw.
                AppConfig.Instance().DbServer = settings.Organisation;
                // The port is passed as the AccessMode integer converted to text.
                AppConfig.Instance().DbPort = settings.AccessMode.ToString();
                AppConfig.Instance().DbName = settings.Department;
                AppConfig.Instance().DbUser = settings.Region;
                AppConfig.Instance().DbPassword = settings.Directory;
                AppConfig.Instance().UseSsl = settings.IsActive.Value;
                AppConfig.Instance().DbType = StringTable.h();
            }
            // DataRootFolder must be set before IsLockError, which looks for its log file there.
            if (!string.IsNullOrEmpty(settings.Procedure))
            {
                AppConfig.Instance().DataRootFolder = settings.Procedure;
            }
            // Empty or absent values leave the existing application setting unchanged.
            if (!string.IsNullOrEmpty(settings.Login))
            {
                AppConfig.Instance().SupportPhone = settings.Login;
            }
        }

        /// <summary>
        ///  Устанавливает соединение с БД с использованием текущих настроек.
        /// </summary>
        private static void ConnectToDatabase()
        {
            // DbType was set by ApplyConnectionSettings, or keeps its configured value if neither
            // branch ran.
            if (AppConfig.Instance().DbType == StringTable.h())
            {
                AppConfig.Instance().SignerFooterText = StringTable.I();
            }
            else if (AppConfig.Instance().DbType == StringTable.H() && AppConfig.Instance().IsReplicaEnabled)
            {
                // The file database type is rejected when replication is enabled, before any
                // connection attempt.
                throw new NotSupportedException(StringTable.i());
            }
            // The connection is stored globally before Open, so on failure a created but unopened
            // connection remains assigned.
            try
            {
                // создаем объект соединения и открываем его
                (DB.g_Connection = DbConnectionManager.CreateConfiguredConnection()).Open();
            }
            catch (Exception exc)
            {
                // Wraps the driver error, which stays available as the inner exception in the log.
                throw new Exception(StringTable.J(), exc);
            }
        }

        /// <summary>
        ///  Проверяет, заданы ли параметры подключения.
        /// </summary>
        private static bool IsDataExists(SessionParameters settings)
        {
            // True when any server field is given. When all of them are empty, AccessMode is 0 and
            // only the SSL flag is present, that flag alone still counts as data.
            if (string.IsNullOrEmpty(settings.Organisation) && settings.AccessMode == 0 && string.IsNullOrEmpty(settings.Department) && string.IsNullOrEmpty(settings.Region) && string.IsNullOrEmpty(settings.Directory))
            {
                return settings.IsActive.HasValue;
            }
            return true;
        }

        /// <summary>
        ///  Разбирает аргументы командной строки.
        /// </summary>
        private static SessionParameters ArgsToArgumentsParse(string[] args)
        {
            // Unknown keys and malformed arguments are ignored silently; missing values keep their
            // defaults.
            SessionParameters settings = new SessionParameters();
            foreach (string argument in args)
            {
                if (!string.IsNullOrEmpty(argument))
                {
                    // каждый аргумент имеет вид ключ-значение через разделитель '='
                    string[] items = argument.Split('=');
                    // Only an exact key=value pair counts, so a value containing '=', such as a
                    // password with '=', is dropped entirely.
                    if (items.Length == 2)
                    {
                        string key = items[0];
                        string val = items[1];
                        // Keys are matched case-sensitively; when a key repeats, the last value
                        // wins.
                        ArgToSettingsParse(settings, key, val);
                    }
                }
            }
            return settings;
        }

        /// <summary>
        ///  Записывает значение аргумента в параметры запуска.
        /// </summary>
        private static void ArgToSettingsParse(SessionParameters settings, string key, string val)
        {
            if (key == StringTable.j())
            {
                settings.InputFile = val;
            }
            else if (key == StringTable.K())
            {
                // The JSON file is read while parsing, so an unreadable file fails in the parse
                // step and its error names all the arguments.
                settings.TransferSettings = LoadTransferSettings(val);
            }
            else if (key == StringTable.k())
            {
                settings.Login = val;
            }
            else if (key == StringTable.L())
            {
                settings.Procedure = val;
            }
            else if (key == StringTable.l())
            {
                settings.Organisation = val;
            }
            else if (key == StringTable.M())
            {
                int accessMode = 0;
                // A non-numeric value leaves AccessMode at 0, which counts as not given.
                if (int.TryParse(val, out accessMode))
                {
                    settings.AccessMode = accessMode;
                }
            }
            else if (key == StringTable.m())
            {
                settings.Department = val;
            }
            else if (key == StringTable.N())
            {
                settings.Region = val;
            }
            else if (key == StringTable.n())
            {
                settings.Directory = val;
            }
            else if (key == StringTable.O())
            {
                bool IgnoreCase = true;
                // Any value other than "true", in any case, gives false but still marks the flag
                // as given.
                bool value = string.Compare(val, "true", IgnoreCase) == 0;
                settings.IsActive = value;
            }
        }

        /// <summary>
        ///  Проверяет полноту и корректность параметров запуска.
        /// </summary>
        /// <param name="settings">Параметры запуска</param>
        private static void ArgsValidation(SessionParameters settings)
        {
            // Complete means all five server fields are non-empty, AccessMode is non-zero, and the
            // SSL flag was given.
            bool isComplete;
            if (!string.IsNullOrEmpty(settings.Organisation) && settings.AccessMode != 0 && !string.IsNullOrEmpty(settings.Department) && !string.IsNullOrEmpty(settings.Region) && !string.IsNullOrEmpty(settings.Directory))
            {
                isComplete = settings.IsActive.HasValue;
            }
            else
            {
                isComplete = false;
            }
            // Partial server parameters are an error. Otherwise only the file path is checked: it
            // must exist if it was given.
            if (IsDataExists(settings))
            {
                if (!isComplete)
                {
                    throw new ArgumentNullException(StringTable.P());
                }
            }
            else if (!string.IsNullOrEmpty(settings.InputFile) && !File.Exists(settings.InputFile))
            {
                // When neither a file nor server parameters are given, validation passes and the
                // configured database is used.
                throw new ArgumentNullException(string.Format(StringTable.p(), settings.InputFile));
            }
        }

        /// <summary>
        ///  Загружает настройки обмена из json-файла.
        /// </summary>
        private static DataTransferSettings LoadTransferSettings(string fileName)
        {
            // The whole file is read into memory; malformed JSON throws from the deserializer.
            string json = string.Empty;
            using (StreamReader reader = new StreamReader(fileName))
            {
                json = reader.ReadToEnd();
            }
            // JSON content of null yields a null settings object.
            return JsonConvert.DeserializeObject<DataTransferSettings>(json);
        }

        /// <summary>
        /// Raised from the exchange manager, possibly on another thread; Console calls are
        /// thread-safe.
        /// </summary>
        private static void WriteConsoleMessage(string msg)
        {
            Console.WriteLine(msg);
        }

        /// <summary>
        /// Errors go to stderr, so they stay separate from progress on stdout.
        /// </summary>
        private static void WriteConsoleError(string msg)
        {
            Console.Error.WriteLine(msg);
        }

        /// <summary>
        ///  Обработчик завершения обмена.
        /// </summary>
        private static void OnExchangeCompleted(DataTransferResult result)
        {
            // отправим сигнал о штатном завершении работы, запрос на Cancel больше не принимается
            cancelEvent.Set();
            // закроем поток мониторинга сообщений - штатное завершение работы
            thrLogMonitor.Abort();
        }

        /// <summary>
        ///  Ожидает с консоли команду отмены и передает ее менеджеру обмена.
        /// </summary>
        static void TraceSolverMessages(object name)
        {
            // Runs on a background thread. Reading stdin until the exact line "cancel", which the
            // desktop program writes, it ends quietly at end of input or when the thread is aborted.
            string consoleInput = string.Empty;
            // The wait for readiness matters: the cancel phrase may arrive before StartDataTransfer, and
            // solver is only usable after the event is set.
            try
            {
                do
                {
                    // получить данные из входного потока данных
                    consoleInput = Console.ReadLine();
                    // End of input, such as redirected or closed stdin, ends monitoring without
                    // cancelling.
                    if (consoleInput == null)
                    {
                        return;
                    }
                }
                while (consoleInput != "cancel");
                // ждем готовности менеджера обмена принять отмену
                if (WaitHandle.WaitAny(new WaitHandle[] { watiCancelInputEvent }) == 0)
                {
                    // отправка запроса на отмену
                    solver.CancelStart();
                }
            }
            catch (ThreadAbortException)
            {
                // штатное завершение потока мониторинга
            }
        }

        #endregion
    }
}
