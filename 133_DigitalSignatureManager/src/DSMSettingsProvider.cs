using System;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using System.Configuration;
using System.Windows.Forms;
using System.Xml;

namespace DigitalSignatureManager
{
    /// <summary>
    /// Провайдер сохранения настроек в файл.
    /// </summary>
    [DebuggerDisplay("Type={GetType().Name}; FileName={SettingsFileName}")]
    public class DSMSettingsProvider : SettingsProvider
    {
        /// <summary>
        /// Документ-настроек.
        /// </summary>
        private XmlDocument doc;

        /// <summary>
        /// Gets or sets the name of the currently executing application.
        /// </summary>
        /// <value></value>
        /// <returns>A <see cref="T:System.String"/> that is the name of this application.
        /// </returns>
        public override string ApplicationName
        {
            get
            {
                return Application.ProductName;
            }
            set
            {
            }
        }

        /// <summary>
        /// Полный путь + имя файла с настроками.
        /// </summary>
        /// <value>Полный путь + имя файла с настроками.</value>
        public string SettingsFileName
        {
            get
            {
                // For example, %APPDATA%\DigitalSignatureManager\DSMSettings.xml. There is one
                // file per Windows user.
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DigitalSignatureManager", "DSMSettings.xml");
            }
        }

        /// <summary>
        /// Initializes the provider.
        /// </summary>
        /// <param name="name">The friendly name of the provider.</param>
        /// <param name="config">A collection of the name/value pairs representing the provider-specific attributes specified in the configuration for this provider.</param>
        public override void Initialize(string name, System.Collections.Specialized.NameValueCollection config)
        {
            // The base provider is registered under the product name, not the name passed in.
            base.Initialize(this.ApplicationName, config);

            doc = new XmlDocument();

            // Проверяем, существует ли каталог с настройками пользователя.
            // Если не существует, создаем.
            var directoryName = Path.GetDirectoryName(SettingsFileName);
            // The folder is created first, because both the template copy and doc.Save below write
            // into it.
            if (!Directory.Exists(directoryName))
            {
                Directory.CreateDirectory(directoryName);
            }

            // Проверяем существует ли файл с настройками для конкретного пользователя
            // Если он не существует - берем за основу шаблон "по умолчанию"
            if (!File.Exists(SettingsFileName))
            {
                // The file is seeded from an embedded template only when no user file exists. A
                // present but unreadable file is handled by the catch below instead.
                var templateStream = this.GetTemplateStream(@"DSMSettings.xml");
                var buf = new byte[templateStream.Length];
                using (templateStream)
                {
                    templateStream.Read(buf, 0, buf.Length);
                }
                using (var fs = new FileStream(SettingsFileName, FileMode.Create, FileAccess.Write))
                {
                    fs.Write(buf, 0, buf.Length);
                }
            }

            // пробуем загрузить файл настроек пользователя
            try
            {
                // Any load failure, such as an empty or malformed file, replaces the file with a
                // bare Settings root. All stored values are then lost.
                doc.Load(SettingsFileName);
            }
            catch (Exception)
            {
                // если загрузка файла не удалась
                // создаем новый файл xml настроек

                doc = new XmlDocument();

                // Xml декларация
                var dec = doc.CreateXmlDeclaration("1.0", "utf-8", string.Empty);
                doc.AppendChild(dec);

                // корневой элемент <Settings>
                var root = doc.CreateElement("Settings");
                doc.AppendChild(root);

                // сохраняем
                doc.Save(SettingsFileName);
            }
        }

        /// <summary>
        /// Loads the settings values from the xml file.
        /// </summary>
        /// <param name="context">The settings context.</param>
        /// <param name="collection">The settings properties.</param>
        /// <returns></returns>
        public override SettingsPropertyValueCollection GetPropertyValues(
            SettingsContext context,
            SettingsPropertyCollection collection)
        {
            var values = new SettingsPropertyValueCollection();
            foreach (SettingsProperty setting in collection)
            {
                var value = new SettingsPropertyValue(setting)
                {
                    IsDirty = false
                };

                // ищем элемент в документе по имени настройки
                var settingNode = doc.DocumentElement.SelectSingleNode(setting.Name);

                // если элемент не найден, то значением настройки будет значение по умолчанию
                object settingValue = setting.DefaultValue;

                if (settingNode != null)
                {
                    settingValue = settingNode.InnerText;
                }

                // A missing element reads back as the DefaultSettingValue declared on the setting.
                value.SerializedValue = settingValue;

                values.Add(value);
            }

            return values;
        }

        /// <summary>
        /// Saves the settings values to the xml file.
        /// </summary>
        /// <param name="context">The settings context.</param>
        /// <param name="collection">The settings properties.</param>
        public override void SetPropertyValues(SettingsContext context, SettingsPropertyValueCollection collection)
        {
            foreach (SettingsPropertyValue value in collection)
            {
                // A setting whose serialized value is null is skipped, so its element keeps the
                // old text.
                if (value.SerializedValue == null)
                {
                    continue;
                }
                // ищем элемент по имени настройки
                var node = doc.DocumentElement.SelectSingleNode(value.Name);
                // если элемент не найден, то создаем его
                if (node == null)
                {
                    node = doc.CreateElement(value.Name);
                }
                node.InnerText = value.SerializedValue.ToString();
                // If the node is already in the document, AppendChild moves it to the end instead
                // of adding a duplicate.
                doc.DocumentElement.AppendChild(node);
            }

            // The whole document is rewritten on every save, even if no value changed.
            doc.Save(SettingsFileName);
        }

        /// <summary>
        /// Получает поток, содержащиц шаблон настроек пользователя (если файл с настройками пользователя не существует).
        /// </summary>
        /// <param name="resourceName">Полное имя файла.</param>
        /// <returns>Поток, содержащий шаблон файла.</returns>
        private Stream GetTemplateStream(string resourceName)
        {
            var realResourceName = string.Empty;

            // Manifest resource names carry the namespace and folder as a prefix, so the match is
            // by suffix. The first match wins.
            foreach (var item in this.GetType().Assembly.GetManifestResourceNames())
            {
                if (item.EndsWith(resourceName))
                {
                    realResourceName = item;
                    break;
                }
            }

            if (!string.IsNullOrEmpty(realResourceName))
            {
                return this.GetType().Assembly.GetManifestResourceStream(realResourceName);
            }

            // Without an embedded template, Initialize fails when the user file is missing.
            throw new FileNotFoundException(resourceName);
        }
    }
}
