using log4net;
using log4net.Appender;
using log4net.Layout;
using log4net.Repository.Hierarchy;
using Microsoft.Win32;
using OBVEVO.Reports.Addin;
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace AMAOfficeAddinInstaller
{
    /// <summary>
    /// Коды выхода из программы
    /// </summary>
    enum AppExitCodes
    {
        /// <summary>
        /// Ошибка
        /// </summary>
        Error = -1,
        /// <summary>
        /// ОК
        /// </summary>
        OK = 0,
        /// <summary>
        /// MS Word открыт
        /// </summary>
        MSWordIsOpen = 1,
        /// <summary>
        /// Объектная библиотека AMA уже удалена
        /// </summary>
        AlreadyUninstalled = 2
    }

    /// <summary>
    /// Программа, устанавливающая и удаляющая заправки для сохранения данных в файле MS Word
    /// </summary>
    public sealed class OfficeAddinInstaller
    {
        /// <summary>
        /// Upper bound, in milliseconds, both for waiting on Word to close and for each child
        /// RegAsm or CasPol process: 60 * 1000 = 60000.
        /// </summary>
        private const int ONE_MINUTE = 60 * 1000;

        /// <summary>
        /// Key under HKEY_CURRENT_USER that Word reads to load the add-in; install creates it, and
        /// uninstall and install rollback delete the whole tree.
        /// </summary>
        private static readonly string AddinRegistryPath = @"Software\Microsoft\Office\Word\Addins\AMAOfficeAddIn.OfficeConnection";

        private static readonly ILog _log = LogManager.GetLogger(nameof(OfficeAddinInstaller));
        /// <summary>
        /// Current output sink: the console, or the progress window when not in quiet mode. All
        /// message and error output goes through it as well as to the log.
        /// </summary>
        private static TextWriter _writer;

        /// <summary>
        /// Точка входа в программу
        /// </summary>
        /// <param name="args">Аргументы запуска</param>
        /// <returns>Код выхода из приложения</returns>
        [STAThread]
        private static int Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Объявляем
            bool bMutexExist = false;
            Mutex mtxNewApp = null;
            string addinInstallerExeName = Path.GetFileName(typeof(OfficeAddinInstaller).Assembly.Location);
            AppExitCodes exitCode = AppExitCodes.OK;
            
            _writer = Console.Out;
            try
            {
                // Защита от создания нескольких процессов приложения
                mtxNewApp = new Mutex(false, addinInstallerExeName, out bMutexExist);
                if (bMutexExist)
                {
                    // Takes ownership so that the finally block can release it; releasing a mutex
                    // this thread does not own would throw.
                    mtxNewApp.WaitOne();
                }
                else
                {
                    // Raised before log4net is set up, so this message reaches only the console
                    // writer.
                    throw new Exception(string.Format("Процесс \"{0}\" уже запущен", addinInstallerExeName));
                }
                // Журналирование работы
                InitLog4Net();
                // Запуск приложения
                exitCode = StartApplication(args);
            }
            catch (MSWordOpenedException ex)
            {
                // Word found open outside the worker actions ends the program with exit code 1.
                WriteError(ex.Message);
                exitCode = AppExitCodes.MSWordIsOpen;
            }
            catch (Exception ex)
            {
                WriteError(ex.Message);
                exitCode = AppExitCodes.Error;
            }
            finally
            {
                try
                {
                    // Release only the mutex this process created and owns; any failure while
                    // releasing turns the result into an error.
                    if (bMutexExist)
                    {
                        mtxNewApp.ReleaseMutex();
                    }
                }
                catch
                {
                    exitCode = AppExitCodes.Error;
                }
            }

            // Logged after the mutex is released; if setup failed before InitLog4Net, the
            // repository has no appenders and nothing is written.
            _log.InfoFormat("Завершение работы утилиты установки надстройки LORDATEC для Microsoft Word (код завершения: {0}).", (int)exitCode);
            // Выход из приложения
            return (int)exitCode;
        }

        /// <summary>
        /// Запуск работы программы
        /// </summary>
        /// <param name="args">Аргументы запуска</param>
        /// <returns>Код завершения</returns>
        private static AppExitCodes StartApplication(string[] args)
        {
            bool silentMode = false;
            // Quiet mode is read only from the second argument, e.g. "/i /q"; a lone "/q" is taken
            // as the action and prints help.
            if (args.Length > 1)
            {
                if (string.Equals(args[1],"/q", StringComparison.OrdinalIgnoreCase)
                    || string.Equals(args[1], "/quiet", StringComparison.OrdinalIgnoreCase))
                {
                    _writer = Console.Out;
                    silentMode = true;
                }
            }

            AppExitCodes exitCode = AppExitCodes.OK;
            if (args.Length > 0)
            {
                ProgressDialogMessageWriter writer = null;
                // The dialog must be shown before any step runs, because messages are dropped
                // until its window handle exists.
                if(!silentMode) _writer = writer = new ProgressDialogMessageWriter();
                if (!silentMode) writer.ShowDialog();

                // Action names are compared case-sensitively, unlike the quiet switches; "/I"
                // falls through to help.
                switch (args[0])
                {
                    case "/i":
                    case "/install":
                        _log.InfoFormat("Запуск установки надстройки LORDATEC для Microsoft Word.");
                        if (!silentMode) writer.Title = @"Установка надстройки LORDATEC для Microsoft Word";
                        exitCode = StartActionAndWait(new Action(InstallWordAddin));
                        break;

                    case "/u":
                    case "/uninstall":
                        _log.InfoFormat("Запуск удаления надстройки LORDATEC для Microsoft Word.");
                        if (!silentMode) writer.Title = @"Удаление надстройки LORDATEC для Microsoft Word";
                        exitCode = StartActionAndWait(new Action(UninstallWordAddin));
                        break;

                    case "/update":
                        _log.InfoFormat("Запуск обновления надстройки LORDATEC для Microsoft Word.");
                        if (!silentMode) writer.Title = @"Обновление надстройки LORDATEC для Microsoft Word";
                        // An update first uninstalls. "Already uninstalled" still lets the install
                        // go ahead, while any other failure ends the update with that code.
                        exitCode = StartActionAndWait(new Action(UninstallWordAddin));
                        if (exitCode == AppExitCodes.OK || exitCode == AppExitCodes.AlreadyUninstalled)
                        {
                            // Its result is ignored. If Word is still open after a minute, the
                            // install that follows reports MSWordIsOpen itself.
                            StartActionAndWait(new Action(WaitWordClose));
                            exitCode = StartActionAndWait(new Action(InstallWordAddin));
                        }
                        break;
                    default:
                        _log.InfoFormat("Вывод справки. Запуск с параметрами: '{0}'.", string.Join(", ", args));
                        if (!silentMode) writer.Title = @"Вывод справки по программе";
                        WriteHelp();
                        break;
                }

                if(!silentMode) writer.Close();
            }
            else
            {
                // Выводим справку
                ProgressDialogMessageWriter writer = null;
                // With no arguments silentMode is always false, so the help window is always
                // shown. It is never closed here and stays open until the process exits.
                if (!silentMode)
                {
                    _writer = writer = new ProgressDialogMessageWriter();
                    writer.Title = @"Вывод справки по программе";
                    writer.ShowDialog();
                }

                _log.InfoFormat("Вывод справки. Запуск с параметрами: '{0}'.", string.Join(", ", args));
                WriteHelp();
            }
            // The help path always returns OK.
            return exitCode;
        }

        /// <summary>
        /// Выполнить действие
        /// </summary>
        /// <param name="action">Метод, выполняющий действие</param>
        private static AppExitCodes StartActionAndWait(Action action)
        {
            IAsyncResult result = null;
            Func<Action, AppExitCodes> doInstall = DoInstallAction;
            // The action runs on a thread-pool thread while this UI thread pumps messages, so the
            // progress window stays responsive.
            result = doInstall.BeginInvoke(action, null, null);

            // Busy loop: it spins a CPU core until the action completes.
            while (!result.IsCompleted)
            {
                Application.DoEvents();
            }

            // DoInstallAction catches every exception, so EndInvoke returns a code instead of
            // rethrowing.
            return doInstall.EndInvoke(result);
        }

        /// <summary>
        /// Выполнить действие
        /// </summary>
        /// <param name="action">Метод, выполняющий действие</param>
        private static AppExitCodes DoInstallAction(Action action)
        {
            try
            {
                action();
                return AppExitCodes.OK;
            }
            catch (AddinAlreadyUninstalledException ex)
            {
                WriteError(ex.Message);
                return AppExitCodes.AlreadyUninstalled;
            }
            catch (MSWordOpenedException ex)
            {
                WriteError(ex.Message);
                return AppExitCodes.MSWordIsOpen;
            }
            catch (Exception ex)
            {
                WriteError(ex.Message);
                return AppExitCodes.Error;
            }
        }

        /// <summary>
        /// Ждать закрытия Word
        /// </summary>
        /// <exception cref="MSWordOpenedException">MS Word не закрыт</exception>
        private static void WaitWordClose()
        {
            // Polls every 3 seconds. It gives up on the first check after 60 s, so the total wait
            // can reach about 63 s.
            var timer = new Stopwatch();
            timer.Start();
            while (IsMsWordOpen())
            {
                Thread.Sleep(3 * 1000);

                // Не дождались закрытия в течение 1 минуты
                if (timer.ElapsedMilliseconds > ONE_MINUTE)
                {
                    throw new MSWordOpenedException("На компьютере есть открытые процессы программы Microsoft Word, закройте их, а затем возобновите установку надстройки снова.");
                }
            }
            timer.Stop();
        }

        /// <summary>
        /// Установка надстройки LORDATEC
        /// </summary>
        private static void InstallWordAddin()
        {
            var officeConnection = new OfficeConnection();
            // Проверяем на то, что надстройка уже зарегистрирована на компьютере
            WriteMessage("Проверка наличия установленной надстройки на компьютере.");
            // Installing over an existing install is refused with a general error (exit code -1),
            // not AlreadyUninstalled.
            if (officeConnection.IsInstalled())
            {
                throw new Exception("Надстройка LORDATEC для Microsoft Word уже установлена.");
            }

            // Проверяем на то, что MS Word закрыт (так как после регистрации надстройки выполняется запись в основной шаблон Normal.dot)
            WriteMessage("Проверка запущенных процессов Microsoft Word.");
            if (IsMsWordOpen())
            {
                throw new MSWordOpenedException("На компьютере есть открытые процессы программы Microsoft Word, закройте их, а затем возобновите установку надстройки снова.");
            }

            // Путь до dll с надстройкой
            WriteMessage("Проверка наличия библиотеки в папке Помощника Арбитражного Управляющего.");
            string comDllPath = GetAddinLibraryPath();
            if (!File.Exists(comDllPath))
            {
                throw new FileNotFoundException(
                    string.Format("Файл библиотеки с надстройкой LORDATEC {0} не найден.", Path.GetFileName(comDllPath)));
            }

            // Путь до папки .NET Framework
            string netFramework = GetNetFrameworkPath();

            // Путь до папки 64-битного .NET Framework
            string netFramework64 = GetNetFramework64Path();
            // The 64-bit tools are used only when the Framework64 folder exists, which is taken as
            // the sign of 64-bit Windows.
            bool isWindowsX64 = Directory.Exists(netFramework64);

            // Регистрация компонентов надстройки
            WriteMessage("Регистрация сборки надстройки с помощью RegAsm.exe.");
            

            // Both the 32-bit and 64-bit registrations are needed so the add-in loads in either
            // bitness of Word.
            RegisterDllByRegAsm(comDllPath, netFramework);
            if (isWindowsX64)
            {
                WriteMessage("Регистрация сборки надстройки с помощью RegAsm.exe x64.");
                RegisterDllByRegAsm(comDllPath, netFramework64);
            }

            // If CasPol fails, the RegAsm registrations are undone so no half-installed COM
            // registration is left behind.
            try
            {
                WriteMessage("Настройка политики управления доступом к коду надстройки с помощью CasPol.exe.");
                SetDllCodeAccessByCasPol(comDllPath, netFramework);
                if (isWindowsX64)
                {
                    WriteMessage("Настройка политики управления доступом к коду надстройки с помощью CasPol.exe x64.");
                    SetDllCodeAccessByCasPol(comDllPath, netFramework64);
                }
            }
            catch
            {
                WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe.");
                UnregisterDllByRegAsm(comDllPath, netFramework);
                if (isWindowsX64)
                {
                    WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe x64.");
                    UnregisterDllByRegAsm(comDllPath, netFramework64);
                }
                throw;
            }
            
            // Регистрация информации о надстройке
            try
            {
                WriteMessage("Добавление информации о надстройке в реестр Windows.");
                var key = Registry.CurrentUser.CreateSubKey(AddinRegistryPath);
                key.SetValue("FriendlyName", "Помощник Арбитражного Управляющего");
                // LoadBehavior 16 is the Office value that loads the add-in on its first run,
                // after which Office changes the value itself.
                key.SetValue("LoadBehavior", 16);

                WriteMessage("Добавление панели инструментов надстройки в общий шаблон документов, Normal.dot.");

                // Добавление панели инструментов в шаблон
                officeConnection.ErrorOccured += OnOfficeConnectionError;
                officeConnection.RestorePluginSettings(false);
            }
            catch
            {
                WriteMessage("Удаление сведений о надстройке LORDATEC для Microsoft Word, из реестра Windows");
                // Throws if the key was never created; that exception then replaces the original
                // error.
                Registry.CurrentUser.DeleteSubKeyTree(AddinRegistryPath);

                WriteMessage("Удаление панели инструментов из общего файла шаблонов, Normal.dot");
                officeConnection.Unregister();

                WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe.");
                UnregisterDllByRegAsm(comDllPath, netFramework);
                if (isWindowsX64)
                {
                    WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe x64.");
                    UnregisterDllByRegAsm(comDllPath, netFramework64);
                }

                throw;
            }
            finally
            {
                officeConnection.ErrorOccured -= OnOfficeConnectionError;
            }
            WriteMessage("Установка надстройки успешно завершена.");
        }

        /// <summary>
        /// Удаление надстройки LORDATEC
        /// </summary>
        private static void UninstallWordAddin()
        {
            var officeConnection = new OfficeConnection();
            // Проверяем на то, что надстройка уже зарегистрирована на компьютере
            WriteMessage("Проверка наличия установленной надстройки на компьютере.");
            // Throws the dedicated exception so that /update can tell "nothing to remove" apart
            // from a real failure.
            if (!officeConnection.IsInstalled())
            {
                throw new AddinAlreadyUninstalledException("Надстройка LORDATEC для Microsoft Word уже удалена.");
            }

            // Проверяем на то, что MS Word закрыт (так как при снятии регистрации надстройки выполняется запись в основной шаблон Normal.dot)
            WriteMessage("Проверка запущенных процессов Microsoft Word.");
            if (IsMsWordOpen())
            {
                throw new MSWordOpenedException("На компьютере есть открытые процессы программы Microsoft Word, закройте их, а затем возобновите удаление надстройки снова.");
            }

            // Путь до dll с надстройкой
            WriteMessage("Проверка наличия библиотеки в папке Помощника Арбитражного Управляющего.");
            string comDllPath = GetAddinLibraryPath();
            if (!File.Exists(comDllPath))
            {
                throw new FileNotFoundException(
                    string.Format("Файл библиотеки с надстройкой LORDATEC {0} не найден.", Path.GetFileName(comDllPath)));
            }

            // Путь до папки .NET Framework
            string netFramework = GetNetFrameworkPath();

            // Путь до папки 64-битного .NET Framework
            string netFramework64 = GetNetFramework64Path();
            bool isWindowsX64 = Directory.Exists(netFramework64);

            // Удаление панели с главной вкладки
            WriteMessage("Удаление панели инструментов из общего файла шаблонов, Normal.dot");
            // The toolbar is removed while the COM registration still exists, before the
            // registration is undone.
            try
            {
                officeConnection.ErrorOccured += OnOfficeConnectionError;
                officeConnection.Unregister();
            }
            finally
            {
                officeConnection.ErrorOccured -= OnOfficeConnectionError;
            }

            // Удаляем информацию о надстройке из реестра
            WriteMessage("Удаление сведений о надстройке LORDATEC для Microsoft Word, из реестра Windows");
            // DeleteSubKeyTree throws when the key is missing, which stops the uninstall before
            // RegAsm /unregister runs.
            Registry.CurrentUser.DeleteSubKeyTree(AddinRegistryPath);

            // Отмена регистрации компонентов надстройки
            WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe.");
            UnregisterDllByRegAsm(comDllPath, netFramework);
            if (isWindowsX64)
            {
                WriteMessage("Отмена регистрации сборки надстройки с помощью RegAsm.exe x64.");
                UnregisterDllByRegAsm(comDllPath, netFramework64);
            }

            WriteMessage("Удаление надстройки успешно завершено.");
        }

        /// <summary>
        /// Вывести в консоль или диалоговое окно информацию о работе приложения.
        /// </summary>
        private static void WriteHelp()
        {
            // Column widths: the switch is padded to 20 characters and the description to 40.
            WriteMessage("{0,-20}{1,-40}", "/i[nstall]", "- Установить надстройку LORDATEC для Microsoft Word");
            WriteMessage("{0,-20}{1,-40}", "/u[ninstall]", "- Удалить надстройку LORDATEC для Microsoft Word");
            WriteMessage("{0,-20}{1,-40}", "/update", "- Обновить надстройку LORDATEC для Microsoft Word");
        }

        /// <summary>
        /// Вывести сообщение
        /// </summary>
        /// <param name="message">Сообщение</param>
        private static void WriteMessage(string message)
        {
            _writer.WriteLine(message);
            _log.Info(message);
        }

        /// <summary>
        /// Вывести сообщение
        /// </summary>
        /// <param name="format">Шаблон</param>
        /// <param name="args">Параметры (при необходимости)</param>
        private static void WriteMessage(string format, params object[] args)
        {
            // Formatted once for the writer; log4net formats the same format string and arguments
            // again on its side.
            _writer.WriteLine(string.Format(format, args));
            _log.InfoFormat(format, args);
        }

        /// <summary>
        /// Вывести информацию об ошибке
        /// </summary>
        /// <param name="message">Сообщение об ошибке</param>
        private static void WriteError(string message)
        {
            _writer.WriteLine(message);
            _log.Error(message);
        }

        /// <summary>
        /// Обработка ошибки, возникшей при работе с надстройкой Microsoft Word.
        /// </summary>
        /// <param name="message">Сообщение об ошибке</param>
        /// <param name="ex">Ошибка</param>
        private static void OnOfficeConnectionError(string message, Exception ex)
        {
            _log.Error(message, ex);
        }

        /// <summary>
        /// Получить полный путь до библиотеки с надстройкой LORDATEC для Microsoft Word.
        /// </summary>
        /// <returns>Полный путь до файла с библиотекой с надстройкой</returns>
        private static string GetAddinLibraryPath()
        {
            // Библиотека будет всегда в одной папке с установщиком
            return typeof(OfficeConnection).Assembly.Location;
        }

        /// <summary>
        /// Отменить регистрацию компонентов, входящих в файл библиотеки
        /// </summary>
        /// <param name="comDllPath">Полный путь до файла библиотеки</param>
        /// <param name="nfPath">Путь до папки c .NET Framework</param>
        /// <exception cref="System.IO.FileNotFoundException">Не найден файл программы RegAsm.exe</exception>
        /// <exception cref="Exception">Ошибка при выполнении программы RegAsm.exe</exception>
        private static void UnregisterDllByRegAsm(string comDllPath, string nfPath)
        {
            string exePath = Path.Combine(nfPath, "RegAsm.exe");
            if (!File.Exists(exePath))
            {
                throw new FileNotFoundException(
                    string.Format("Файл программы RegAsm.exe не найден по пути {0}.", nfPath));
            }
            string arguments = string.Format("\"{0}\" /unregister", comDllPath);
            int exitCode = StartProcess(exePath, arguments);
            if (exitCode != 0)
            {
                throw new Exception(GetBadProcessExitCodeMessage("RegAsm.exe", exitCode));
            }
        }

        /// <summary>
        /// Зарегистрировать компоненты, входящие в файл библиотеки
        /// </summary>
        /// <param name="comDllPath">Полный путь до файла библиотеки</param>
        /// <param name="nfPath">Путь до папки c .NET Framework</param>
        /// <exception cref="System.IO.FileNotFoundException">Не найден файл программы RegAsm.exe</exception>
        /// <exception cref="Exception">Ошибка при выполнении программы RegAsm.exe</exception>
        private static void RegisterDllByRegAsm(string comDllPath, string nfPath)
        {
            string exePath = Path.Combine(nfPath, "RegAsm.exe");
            if (!File.Exists(exePath))
            {
                throw new FileNotFoundException(
                    string.Format("Файл программы RegAsm.exe не найден по пути {0}.", nfPath));
            }
            // /codebase stores the DLL's file path in the registry, so COM can load it without the
            // GAC; the path must stay valid after install.
            string arguments = string.Format("\"{0}\" /codebase", comDllPath);
            int exitCode = StartProcess(exePath, arguments);
            if (exitCode != 0)
            {
                throw new Exception(GetBadProcessExitCodeMessage("RegAsm.exe", exitCode));
            }
        }

        /// <summary>
        /// Установить политику управления доступом к коду сборки, используя CasPol.exe
        /// </summary>
        /// <param name="comDllPath">Полный путь до файла библиотеки</param>
        /// <param name="nfPath">Путь до папки c .NET Framework</param>
        /// <exception cref="System.IO.FileNotFoundException">Не найден файл программы CasPol.exe</exception>
        /// <exception cref="Exception">Ошибка при выполнении программы CasPol.exe</exception>
        private static void SetDllCodeAccessByCasPol(string comDllPath, string nfPath)
        {
            string exePath = Path.Combine(nfPath, "CasPol.exe");
            if (!File.Exists(exePath))
            {
                throw new FileNotFoundException(
                    string.Format("Файл программы CasPol.exe не найден по пути {0}.", nfPath));
            }
            // -u works on user-level policy, -pp off turns off the confirmation prompt, and the
            // code group grants FullTrust to the DLL's URL.
            string arguments = string.Format("-u -pp off -ag All_Code -url \"{0}\" FullTrust -n Reminder -d Reminder", comDllPath);
            int exitCode = StartProcess(exePath, arguments);
            if (exitCode != 0)
            {
                throw new Exception(GetBadProcessExitCodeMessage("CasPol.exe", exitCode));
            }
        }

        private static string GetBadProcessExitCodeMessage(string processName, int exitCode)
        {
            return string.Format("Процесс {0} завершился с кодом: {1}.",
                                    processName, exitCode);
        }

        /// <summary>
        /// Получить путь до папки с .NET Framework (x86)
        /// </summary>
        /// <returns>Полный путь до папки с .NET Framework (x86)</returns>
        private static string GetNetFrameworkPath()
        {
            // Falls back to the directory of the running CLR when the usual v4 x86 folder is
            // missing.
            string nfPath = Path.Combine(Environment.GetEnvironmentVariable("systemroot"), @"Microsoft.NET\Framework\v4.0.30319\");
            if (!Directory.Exists(nfPath))
                nfPath = RuntimeEnvironment.GetRuntimeDirectory();
            return nfPath;
        }

        /// <summary>
        /// Получить путь до папки с .NET Framework (x64)
        /// </summary>
        /// <returns>Полный путь до папки с .NET Framework (x64)</returns>
        private static string GetNetFramework64Path()
        {
            return Path.Combine(Environment.GetEnvironmentVariable("systemroot"), @"Microsoft.NET\Framework64\v4.0.30319\");
        }

        /// <summary>
        /// Открыт ли MS Word
        /// </summary>
        private static bool IsMsWordOpen()
        {
            // Matches by substring and in lower case, so any process whose name contains "winword"
            // counts as Word.
            // Mono reads a process's name when asked, and a process that ended after the listing has none.
            return Process.GetProcesses().FirstOrDefault(p => { try { return p.ProcessName.ToLower().Contains("winword"); } catch (InvalidOperationException) { return false; } }) != null;
        }

        /// <summary>
        /// Запустить процесс
        /// </summary>
        /// <param name="filepath">Полный путь до исполняемого файла</param>
        /// <param name="arguments">Аргументы</param>
        /// <returns>Код выхода</returns>
        private static int StartProcess(string filepath, string arguments = "")
        {
            ProcessStartInfo startInfo = GetProcessStartInfo(filepath, arguments);
            
            var process = new Process
            {
                StartInfo = startInfo,
                EnableRaisingEvents = true
            };
            process.OutputDataReceived += OnProcessOutput;
            process.ErrorDataReceived += OnProcessError;

            try
            {
                process.Start();
                process.BeginOutputReadLine();
                process.BeginErrorReadLine();

                // After the timeout the process is killed. ExitCode is then read from the killed
                // process, and any exception, including one on a process that has not exited,
                // becomes -1.
                process.WaitForExit(ONE_MINUTE);
                if (!process.HasExited)
                {
                    process.Kill();
                }

                return process.ExitCode;
            }
            catch
            {
                // Start or wait failures are reported as exit code -1, which callers treat as a
                // failed step.
                return -1;
            }
            finally
            {
                process.OutputDataReceived -= OnProcessOutput;
                process.ErrorDataReceived -= OnProcessError;
            }
        }

        /// <summary>
        /// Создать объект настроек процесса
        /// </summary>
        /// <param name="filepath">Полный путь до исполняемого файла</param>
        /// <param name="arguments">Аргументы</param>
        /// <returns>Настройки процесса</returns>
        private static ProcessStartInfo GetProcessStartInfo(string filepath, string arguments = "")
        {
            // Console tools write in the OEM code page, so the redirected streams are decoded with
            // it to keep non-ASCII text readable.
            int page = CultureInfo.CurrentCulture.TextInfo.OEMCodePage;
            var encoding = System.Text.Encoding.GetEncoding(page);

            var startInfo = new ProcessStartInfo
            {
                Arguments = arguments,
                WorkingDirectory = Path.GetDirectoryName(filepath),
                FileName = filepath,
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true,
                StandardOutputEncoding = encoding,
                StandardErrorEncoding = encoding
            };

            return startInfo;
        }

        private static void OnProcessOutput(object sender, DataReceivedEventArgs e)
        {
            // A null Data marks the end of the stream.
            if (e == null || e.Data == null) return;
            string message = FormatChildProcessMessage(e.Data);
            WriteMessage(message);
        }

        private static void OnProcessError(object sender, DataReceivedEventArgs e)
        {
            if (e == null || e.Data == null) return;
            string message = FormatChildProcessMessage(e.Data);
            WriteError(message);
        }

        private static string FormatChildProcessMessage(string message)
        {
            // Indents the child output by 10 spaces under the step that started it.
            return string.Format("{0,-10}{1}", string.Empty, message);
        }

        /// <summary>
        /// Инициализация Log4Net
        /// </summary>
        private static void InitLog4Net()
        {
            var hierarchy = (Hierarchy)LogManager.GetRepository();

            var patternFileAppender = new PatternLayout();
            patternFileAppender.ConversionPattern = "%date{yyyy-MM-dd HH:mm:ss} [%-5thread] %-5level %logger - %message%newline";
            patternFileAppender.ActivateOptions();

            var fileAppender = new RollingFileAppender();
            fileAppender.AppendToFile = true;

            string userAppData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            // The log goes to the current user's AppData, in the same folder for every run.
            fileAppender.File = Path.Combine(userAppData,@"EvvoTo\AMA", @"установка_надстройки_ms_word.log");
            
            fileAppender.Layout = patternFileAppender;
            // Rolls over by size: up to 5 backups of 1 GB each, besides the current file.
            fileAppender.MaxSizeRollBackups = 5;
            fileAppender.MaximumFileSize = "1GB";
            fileAppender.RollingStyle = RollingFileAppender.RollingMode.Size;
            fileAppender.StaticLogFileName = true;
            fileAppender.ActivateOptions();
            // Set after ActivateOptions, so the file opened by that first call does not use UTF-8;
            // the second ActivateOptions below reopens it with the encoding applied.
            fileAppender.Encoding = Encoding.UTF8;

            hierarchy.Root.AddAppender(fileAppender);
            fileAppender.ActivateOptions();

            // Keeps the logged events in memory as well; nothing shown here reads them.
            var memoryAppender = new MemoryAppender();
            memoryAppender.ActivateOptions();
            hierarchy.Root.AddAppender(memoryAppender);

            hierarchy.Root.Level = log4net.Core.Level.Info;
            hierarchy.Configured = true;
        }
    }
}
