using valvinia.evrono.Classes.Helpers;
using System;
using System.IO;
using System.Xml;
using log4net;

namespace valvinia.evrono.Classes
{
    /// <summary>
    /// Resolves the AMA install path, database path and files path, falling back to default
    /// locations when the config or registry has no value.
    /// </summary>
    public class AMAConfig
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(AMAConfig));
        private readonly IRegistryService _registryService = new RegistryService();

        /// <summary>
        /// Получает путь к папке приложения AMA в AppData (без проверки существования)
        /// </summary>
        public string AppDataPath
        {
            get
            {
                // The APPDATA variable wins over GetFolderPath, so an overridden environment moves
                // the config lookup.
                string appDataBase = Environment.GetEnvironmentVariable("APPDATA");

                // Fallback на GetFolderPath, если переменная не установлена
                if (string.IsNullOrEmpty(appDataBase))
                {
                    appDataBase = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                }

                return Path.Combine(appDataBase, @"EvvoTo\AMA");
            }
        }

        /// <summary>
        /// Загружает значение поля из конфигурационного файла settings.config
        /// </summary>
        /// <param name="field">Имя поля (например, "DBPATH", "FMPATH")</param>
        /// <returns>Значение поля или null, если поле не найдено или произошла ошибка</returns>
        public string LoadConfig(string field)
        {
            try
            {
                // Формируем путь к файлу конфигурации
                string configFilePath = Path.Combine(AppDataPath, "settings.config");

                // Проверяем существование файла
                if (!File.Exists(configFilePath))
                {
                    _log.Warn($"Файл конфигурации не найден: {configFilePath}");
                    return null;
                }

                // Загружаем XML документ
                XmlDocument xdoc = new XmlDocument();
                xdoc.Load(configFilePath);

                // Получаем узлы по имени поля
                XmlNodeList nodes = xdoc.GetElementsByTagName(field);

                if (nodes.Count == 0)
                {
                    _log.Warn($"Поле '{field}' не найдено в конфигурации");
                    return null;
                }

                // Берем первый узел
                XmlNode node = nodes.Item(0);

                if (node == null)
                {
                    _log.Warn($"Элемент '{field}' в конфигурации равен null");
                    return null;
                }

                // Получаем значение InnerText
                string value = node.InnerText;

                // A whitespace-only value is treated like a missing field, so callers fall through
                // to their defaults.
                if (string.IsNullOrWhiteSpace(value))
                {
                    _log.Warn($"Поле '{field}' в конфигурации пустое");
                    return null;
                }

                return value;
            }
            catch (XmlException xmlEx)
            {
                _log.Error($"Ошибка парсинга XML конфигурации для поля '{field}'", xmlEx);
                return null;
            }
            catch (Exception ex)
            {
                _log.Error($"Ошибка загрузки конфигурации для поля '{field}'", ex);
                return null;
            }
        }

        /// <summary>
        /// Получает путь к базе данных по умолчанию
        /// Используется как fallback, если в настройках не указан путь
        /// </summary>
        private string GetDefaultDbPath()
        {
            // Попытка 1: Публичная папка
            string publicFolder = Environment.GetEnvironmentVariable("PUBLIC");
            // With PUBLIC unset, the path becomes CommonDocuments\LORDATEC. Otherwise it is
            // %PUBLIC%\Documents\LORDATEC.
            if (string.IsNullOrEmpty(publicFolder))
            {
                // Fallback, если переменная не установлена
                publicFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "LORDATEC");
            }
            else
            {
                publicFolder = Path.Combine(publicFolder, "Documents", "LORDATEC");
            }

            string defaultDbPath = Path.Combine(publicFolder, "ama.mdb");

            // The public copy of ama.mdb wins only if the file exists. The install-folder path is
            // returned without checking it.
            if (File.Exists(defaultDbPath))
            {
                return defaultDbPath;
            }

            // Попытка 2: База рядом с установкой AMA
            return Path.Combine(AmaPath, "ama.mdb");
        }

        /// <summary>
        /// Получает путь к папке files по умолчанию в папке установки
        /// </summary>
        private string GetDefaultFilesPath()
        {
            // Основной fallback - папка установки AMA
            string amaPath = AmaPath;

            // Проверяем стандартные папки в установке AMA
            string[] standardFolders = {
                Path.Combine(amaPath, "files"),
                Path.Combine(amaPath, "data"),
                Path.Combine(amaPath, "documents")
            };

            // The first existing folder wins, checked in the order files, data, documents.
            foreach (string folder in standardFolders)
            {
                if (Directory.Exists(folder))
                {
                    return folder;
                }
            }

            // Если ничего не нашли, возвращаем папку установки
            return amaPath;
        }

        /// <summary>
        /// Путь к установленному AMA (из реестра)
        /// </summary>
        public string AmaPath
        {
            // Every read goes to the registry and the file system again, because nothing is
            // cached. ValidateConfiguration reads it twice.
            get
            {
                try
                {
                    // Читаем путь установки из реестра
                    string installRoot = _registryService.GetStringValue(
                        RegistryHive.LocalMachine,
                        @"SOFTWARE\ООО_LORDATEC\Помощник Арбитражного Управляющего\1.0",
                        "InstallRoot",
                        ""
                    );

                    // A registry value pointing to a folder that does not exist is ignored, and
                    // the Program Files candidates are tried instead.
                    if (!string.IsNullOrWhiteSpace(installRoot) && Directory.Exists(installRoot))
                    {
                        _log.Debug($"Путь к AMA получен из реестра: {installRoot}");
                        return installRoot;
                    }

                    // Fallback 1: Проверяем стандартные пути установки
                    string[] possiblePaths = {
                        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "AMA"),
                        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "AMA")
                    };

                    foreach (string path in possiblePaths)
                    {
                        if (Directory.Exists(path))
                        {
                            _log.Debug($"Путь к AMA найден в стандартной директории: {path}");
                            return path;
                        }
                    }

                    // Fallback 2: Если ничего не найдено, возвращаем ProgramFiles\AMA
                    string defaultPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "AMA");
                    _log.Warn($"Путь к AMA не найден, возвращаем значение по умолчанию: {defaultPath}");
                    return defaultPath;
                }
                catch (Exception ex)
                {
                    _log.Error($"Ошибка при определении пути к AMA", ex);
                    return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "AMA");
                }
            }
        }

        /// <summary>
        /// Путь к файлу базы данных (из конфигурации LORDATEC или fallback)
        /// </summary>
        public string AmaDb
        {
            get
            {
                try
                {
                    // Читаем путь из конфигурационного файла LORDATEC
                    string dbPathFromConfig = LoadConfig("DBPATH");

                    // The configured DBPATH is returned without checking that the file exists.
                    if (!string.IsNullOrWhiteSpace(dbPathFromConfig))
                    {
                        return dbPathFromConfig;
                    }

                    // Fallback: Используем предполагаемый путь
                    string defaultPath = GetDefaultDbPath();
                    _log.Debug($"Используется путь к БД по умолчанию: {defaultPath}");
                    return defaultPath;
                }
                catch (Exception ex)
                {
                    _log.Error($"Ошибка при определении пути к базе данных", ex);
                    return Path.Combine(AmaPath, "ama.mdb");
                }
            }
        }

        /// <summary>
        /// Путь к папке с файлами AMA (из конфигурации LORDATEC или fallback)
        /// </summary>
        public string AmaFiles
        {
            get
            {
                try
                {
                    // Читаем путь из конфигурационного файла LORDATEC
                    string filesPathFromConfig = LoadConfig("FMPATH");

                    // FMPATH is returned as is, without a Directory.Exists check.
                    if (!string.IsNullOrWhiteSpace(filesPathFromConfig))
                    {
                        return filesPathFromConfig;
                    }

                    // Fallback: Используем папку установки или стандартные пути
                    string defaultPath = GetDefaultFilesPath();
                    _log.Debug($"Используется путь к файлам по умолчанию: {defaultPath}");
                    return defaultPath;
                }
                catch (Exception ex)
                {
                    _log.Error($"Ошибка при определении пути к файлам", ex);
                    return AmaPath; // Возвращаем папку установки как fallback
                }
            }
        }

        /// <summary>
        /// Проверяет доступность критических путей конфигурации
        /// </summary>
        public bool ValidateConfiguration(out string errorMessage)
        {
            errorMessage = string.Empty;

            try
            {
                // Проверяем существование пути установки AMA
                if (string.IsNullOrWhiteSpace(AmaPath) || !Directory.Exists(AmaPath))
                {
                    errorMessage = "Путь к AMA не найден или не существует";
                    return false;
                }

                // Проверяем, что путь к базе данных определен
                if (string.IsNullOrWhiteSpace(AmaDb))
                {
                    errorMessage = "Путь к базе данных AMA не определен";
                    return false;
                }

                // Проверяем, что директория базы данных существует
                string dbDirectory = Path.GetDirectoryName(AmaDb);
                // This checks only the database folder, not the database file itself.
                if (!Directory.Exists(dbDirectory))
                {
                    errorMessage = $"Директория базы данных не существует: {dbDirectory}";
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                errorMessage = $"Ошибка при валидации конфигурации: {ex.Message}";
                _log.Error(errorMessage, ex);
                return false;
            }
        }
    }
}
