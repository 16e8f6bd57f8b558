using System;

using System.Xml.Serialization;
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Содержит настройки для мастера импорта
    /// </summary>
    public class ImportSettings : IImportSettings
    {
        /// <summary>
        /// Показывать дополнительную страницу для прогресса обновления
        /// Статических данных контрагентов и юр. лиц (при необходимости).
        /// </summary>
        public bool NotShowOptUpdateContragents
        {
            get;
            set;
        }

        /// <summary>
        /// показывать мастер слияния статических данных
        /// </summary>
        public bool ShowMerger
        {
            get;
            set;
        }

        /// <summary>
        /// Адрес чтения файла - IImporter получает через свойство Home
        /// </summary>
        public IHomeBase Home
        {
            get;
            set;
        }

        /// <summary>
        /// Алгоритм для обнаружения дубликатов и конфликтных ситуаций.
        /// </summary>
        public IChecker Checker
        {
            get;
            set;
        }

        public ISelectPanelItem SelectPanelItem
        {
            get;
            set;
        }

        public string PathToDirectoryWithRecentSettings
        {
            get;
            set;
        }

        public string TitleWizard
        {
            get;
            set;
        }

        /// <summary>
        /// Label на странице выбора файла до его выбора
        /// </summary>
        public string SourceFile
        {
            get;
            set;
        }
        public string TextLinkHelp
        {
            get;
            set;
        }

        public string CmdLinkHelp
        {
            get;
            set;
        }

        public string CmdButtonHelp
        {
            get;
            set;
        }

        public bool IsButtonHelpVisible
        {
            get;
            set;
        }

        public ImportSettings()
        {
            // Defaults: the standard wizard title, the help button shown, and an empty file label
            // instead of null.
            TitleWizard = "Мастер импорта данных";
            IsButtonHelpVisible = true;
            SourceFile = String.Empty;
        }
    }
}
