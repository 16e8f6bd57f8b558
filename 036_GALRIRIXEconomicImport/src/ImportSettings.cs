/*
 * Holds the import wizard's options as plain auto-properties. The constructor sets the wizard
 * title, shows the help button and starts with an empty source file, while every other property
 * keeps its default of false or null.
 */
using System;

namespace GALRIRIX.Economic.Import
{
    public class ImportSettings : IImportSettings
    {
        public ImportSettings()
        {
            TitleWizard = "Мастер импорта данных";
            IsButtonHelpVisible = true;
            SourceFile = String.Empty;
        }
        public bool NotShowOptUpdateContragents
        {
            get;
            set;
        }

        public bool ShowMerger
        {
            get;
            set;
        }
        /// <summary>
        /// Home and Checker are only stored here; nothing in this class checks them for null.
        /// </summary>
        public IHomeBase Home
        {
            get;
            set;
        }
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
    }
}
