using System;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;

using log4net;
using log4net.Appender;
using log4net.Layout;
using log4net.Repository.Hierarchy;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
    /// <summary>
    /// Builds one process-wide logger on first use and caches it for the life of the process.
    /// </summary>
    [ComVisible(true)]
    public class LogFactory
    {
        /// <summary>
        /// Прикладная часть наименования файла с логом
        /// </summary>
        private const string LogQFileName = "Optimization_Log";

        /// <summary>
        /// Наименование файла с логом
        /// </summary>
        private static readonly string LogFile = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), StringTable.nl());

        /// <summary>
        /// Объект синхронизации доступа к логу
        /// </summary>
        private static readonly object LogAccessHelper = new object();

        /// <summary>
        /// Класс логирования
        /// </summary>
        private static ILog _logger = null;

        /// <summary>
        /// Метод для получения класса логирования
        /// </summary>
        public static ILog GetLogger()
        {
            // Если класс не инициализирован пробуем его инициализировать
            if (_logger == null)
            {
                // The lock makes concurrent first calls create a single logger.
                lock (LogAccessHelper)
                {
                    // Если класс не инициализирован создаем его еще раз на всякий случай
                    if (_logger == null)
                    {
                        // Checked again because another thread may have finished initialization
                        // while this one waited for the lock.
                        InitLogger();
                    }
                }
            }

            // Возвращаем созданный класс
            return _logger;
        }

        /// <summary>
        /// Метод инициализации класса логирования
        /// </summary>
        private static void InitLogger()
        {
            // Создаем репозитарий для управления классами логирования
            var repoHierarchy = (Hierarchy)LogManager.GetRepository();

            // Создаем новый класс и сразу же привязываем его к ранее созданному 
            // репозитарию
            var iLogger = repoHierarchy.LoggerFactory.CreateLogger(StringTable.nM());
            // Attached to the hierarchy so that Repository below refers to the same repository.
            iLogger.Hierarchy = repoHierarchy;

            // Создаем компонент формирует зафиксированные события
            var rollingFileAppender = CreateRollingFileAppender(LogFile);

            // Добавляем компонент, формирующий зафиксированные события, только если 
            // это включено в настройках
            if (AppConfig.k().UseSignerHighlight)
            {
                // The setting is read only once, on the first GetLogger call. When it is false,
                // this logger gets no appender of its own, and changing it later has no effect
                // until restart.
                iLogger.AddAppender(rollingFileAppender);
            }

            // Сообщаем класу логирования, что он сконфигурирован
            iLogger.Repository.Configured = true;

            // Устанавливаем минимальный уровень событий для фотмирования
            iLogger.Level = log4net.Core.Level.Debug;

            // Привязываем наш класс к интерфейсу, поддерживающиму логирование
            _logger = new log4net.Core.LogImpl(iLogger);
        }

        /// <summary>
        /// Метод создания объекта для формирования зафиксированных событий
        /// </summary>
        /// <param name="logFile">Полный путь к файлу с лог-файлом</param>
        /// <returns>Объект для формирования зафиксированных событий</returns>
        private static IAppender CreateRollingFileAppender(string logFile)
        {
            // Создаем конфигуратор компонента создания зафиксированных событий
            PatternLayout patternLayout = new PatternLayout
            {
                ConversionPattern = StringTable.nm()
            };
            // log4net applies layout options only in ActivateOptions, so it must run after
            // ConversionPattern is set and before the layout is used.
            patternLayout.ActivateOptions();

            // Создаем компонент формирует зафиксированные события
            RollingFileAppender rollingFileAppender = new RollingFileAppender
            {
                Name = StringTable.nM(),
                File = logFile,
                AppendToFile = true,
                MaxSizeRollBackups = 2,
                RollingStyle = RollingFileAppender.RollingMode.Size,
                MaximumFileSize = StringTable.nN(),
                Layout = patternLayout,
                LockingModel = new FileAppender.MinimalLock(), // режим блокировки файла
                StaticLogFileName = true
            };
            // Applies the settings above. The file rolls by size and keeps at most two backups
            // beside the current file. MinimalLock opens the file only for each write, so other
            // processes can read it between writes.
            rollingFileAppender.ActivateOptions();

            return rollingFileAppender;
        }
    }
}
