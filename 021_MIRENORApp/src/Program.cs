/*
 * Runs the desktop app's startup and shutdown. It installs global exception handlers, takes a
 * named mutex so only one copy runs, sets up file logging, checks the license, applies
 * command-line settings and loads the statistics sender, then shows the mail list form. Logging
 * must come before the license check, because the check logs its failures through _log. Every path
 * that returns through Main runs the finally block, which deletes the web view cache and temp
 * folders and then releases the mutex. Exit codes: 0 for a normal run, 1 when the form is
 * cancelled, 2 when the license is rejected, 3 when another copy is running, -1 on a fatal error.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using GARTARO.License;
using log4net;
using log4net.Appender;
using log4net.Core;
using log4net.Config;
using log4net.Repository.Hierarchy;
using MIRENOR.App.Core.ArgStart;
using MIRENOR.App.Core.License;
using MIRENOR.App.Core.RAMS;
using MIRENOR.App.Forms.MailList;
using MIRENOR.App.Helpers;

namespace MIRENOR.App
{
    internal static class Program
    {
        private static ILog _log;

        // Главная точка входа для приложения.
        [STAThread]
        static void Main(string[] args)
        {
            // Both calls must come before any window is created, including the warning box
            // InitAppMutex may show.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // ThreadException catches exceptions on the UI message loop and UnhandledException
            // catches those from other threads; both end in HandleFatalException.
            Application.ThreadException += OnThreadException;
            AppDomain.CurrentDomain.UnhandledException += OnUnhandledException;

            Mutex appMutex = null;

            try
            {
                appMutex = InitAppMutex();

                InitLog4Net();

                var licenseIsCorrect = DoCheckLicense();

                if (licenseIsCorrect)
                {
                    InitSettingsByStartArgs(args);

                    InitRams();

                    using (var FormMain = new FormMailList())
                    {
                        Application.Run(FormMain);
                        if (FormMain.DialogResult == DialogResult.Cancel)
                        {
                            Environment.ExitCode = 1;
                        }
                    }
                }
                else
                {
                    Environment.ExitCode = 2;
                    _log.Info("Утилита была закрыта т.к. текущая лицензия не проходит валидацию.");
                }

            }
            catch (Exception ex)
            {
                HandleFatalException(ex);
            }
            finally
            {
                // Each folder gets up to three delete attempts with a 5 s pause after each
                // failure, so shutdown can wait up to 15 s per folder while files stay locked.
                const int WAIT_TIMEOUT_MS = 5000;
                const int ATTEMPTS = 3;
                DeleteTempFolder(Settings.WebBrowserCacheRoot, WAIT_TIMEOUT_MS, ATTEMPTS);  
                DeleteTempFolder(Settings.TempFolder, WAIT_TIMEOUT_MS, ATTEMPTS);

                ReleaseAppMutex(appMutex);
            }
        }

        /// <summary>
        /// Configures log4net in code: one size-rolling UTF-8 file in the app data folder at Info
        /// level. Any failure is wrapped in ApplicationException so that Main's catch reports it.
        /// </summary>
        private static void InitLog4Net()
        {
            const string LOG_EXTENSION = ".log";
            try
            {
                var repository = (Hierarchy)LogManager.GetRepository();

                var patternLayout = new log4net.Layout.PatternLayout { ConversionPattern = "%date [%thread] %-5level %logger - %message%newline" };
                patternLayout.ActivateOptions();

                var roller = new RollingFileAppender();
                roller.AppendToFile = true;
                roller.File = Path.Combine(Settings.AppDataFolder, "mirenor" + LOG_EXTENSION);
                roller.Layout = patternLayout;
                // The log rolls over at 1 GB and five old files are kept, so the logs can reach
                // about 6 GB in total.
                roller.MaxSizeRollBackups = 5;
                roller.MaximumFileSize = "1GB";
                roller.RollingStyle = RollingFileAppender.RollingMode.Size;
                roller.StaticLogFileName = true;
                roller.ActivateOptions();
                roller.Encoding = System.Text.Encoding.UTF8;
                repository.Root.AddAppender(roller);

                // This second activation runs with Encoding already set, which the first one did
                // not.
                roller.ActivateOptions();
                repository.Root.Level = Level.Info;
                repository.Configured = true;

                _log = LogManager.GetLogger(typeof(Program));
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при инициализации log4net.", ex);
            }
        }

        /// <summary>
        /// The first process takes ownership with WaitOne. A later one shows a warning and ends
        /// with exit code 3 through Environment.Exit, which skips Main's finally block.
        /// </summary>
        private static Mutex InitAppMutex()
        {
            bool app_mutex = false;
            // The mutex is named "MIRENOR" and shared by every copy of the app in the session.
            // createdNew tells whether this process is the first.
            var mutex = new Mutex(false, "MIRENOR", out app_mutex);
            if (app_mutex) // Если текущий процесс зарегистрирован как единственно запущенный
            {              // для перехода в сигнальное состояние дескриптору передается сигнал
                mutex.WaitOne();
            }
            else
            {
                AlertHelper.Warning(null, "Процесс \"" + Application.ProductName + "\" уже запущен.");
                Environment.Exit(3);
            }
            return mutex;
        }

        /// <summary>
        /// Fills MIRENORStartArgs from attribute-marked command-line options, then copies the
        /// archive path and the archive-change permission into Settings.
        /// </summary>
        private static void InitSettingsByStartArgs(string[] args)
        {
            var startArgs = new MIRENORStartArgs();
            ConsoleArgumentsParser.ParseToObjectByConsoleArgAttribute(args, startArgs);

            Settings.SetByStartArgs(startArgs);
        }

        /// <summary>
        /// Reads the license file a second time and stores its contract number and license id in
        /// the shared statistics sender instance; it runs only after DoCheckLicense has succeeded.
        /// </summary>
        private static void InitRams()
        {
            GARTARO.License.License lic_data = new LicenseFileReader().ReadLicense();
            RAMSStatisticSender sender = RAMSStatisticSender.Instance;
            sender.ContractNumber = lic_data.ContractNumber;
            sender.Token = lic_data.LicenseId;
        }

        private static void ReleaseAppMutex(Mutex mutex)
        {
            try
            {
                mutex.ReleaseMutex();
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка при попытке освободить мьютекс: {ex.Message}", ex);
            }
        }
        /// <summary>
        /// A license that cannot be read is logged, shown to the user and treated as invalid;
        /// otherwise LicenseWorker gives the answer.
        /// </summary>
        private static bool DoCheckLicense()
        {
            GARTARO.License.License licenseData = null;
            try
            {
                licenseData = new LicenseFileReader().ReadLicense();
            }
            catch (Exception ex)
            {
                _log.Error(@"Произошла ошибка при проверке лицензии.", ex);
                AlertHelper.Error(null, "Произошла ошибка при загрузке и проверке информации о лицензии LORDATEC.\r\n\r\nПричина: \"" + ex.Message + "\".");
                return false;
            }

            var licenseWorker = new LicenseWorker();
            return licenseWorker.CheckLicense(licenseData);
        }

        private static void OnUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            HandleFatalException(e.ExceptionObject as Exception);
        }

        private static void OnThreadException(object sender, ThreadExceptionEventArgs e)
        {
            HandleFatalException(e.Exception);
        }

        /// <summary>
        /// Shows the message, logs it if logging is ready (the null-conditional covers failures
        /// before InitLog4Net finishes), sets exit code -1 and asks the message loops to close.
        /// </summary>
        private static void HandleFatalException(Exception ex)
        {
            AlertHelper.Error(null, "Произошла необработанная ошибка приложения.\r\n\r\n" + ex.Message + ".");
            _log?.Error(@"Произошла необработанная ошибка приложения.", ex);
            Environment.ExitCode = -1;
            Application.Exit();
        }

        /// <summary>
        /// Retries the deletion while the folder exists and attempts remain. A success breaks out
        /// of the loop, each failure waits timeoutMS and uses up one attempt, and a missing folder
        /// means nothing is done. Errors are never rethrown.
        /// </summary>
        private static void DeleteTempFolder(string dirPath, int timeoutMS, int attempts)
        {
            while (Directory.Exists(dirPath) && attempts > 0)
            {
                try
                {
                    Directory.Delete(dirPath, true);
                }
                catch
                {
                    Thread.Sleep(timeoutMS);
                    attempts--;
                    continue;
                }
                break;
            }
        }

    }

}
