using System;
using System.IO;
using System.Net;
using OBVEVO.Common.Properties;

namespace AmaCore
{
    /// <summary>
    /// Settings of the program, one instance for the process. The callers reach it as Instance(),
    /// GetInstance(), Current(), k(), usersettings() and Default. The database connection and the
    /// file store root (DBTYPE, DBSERVER, DBPORT, DBNAME, DBUSER, DBPASSWORD, SSL, DBPATH,
    /// REPLICADBPATH, FMPATH) are kept in the program's settings file through MySettings; the other
    /// settings live for the run, and a run that changes them (the console from its arguments)
    /// sets them here.
    /// </summary>
    public class AppConfig
    {
        private static readonly AppConfig instance = new AppConfig();

        public static AppConfig Instance() => instance;

        public static AppConfig GetInstance() => instance;

        public static AppConfig Current() => instance;

        public static AppConfig k() => instance;

        public static AppConfig usersettings() => instance;

        public static AppConfig Default => instance;

        private static MySettings Stored => MySettings.Default;

        public string DbType { get => Stored.DBTYPE; set => Stored.DBTYPE = value; }

        public string DbServer { get => Stored.DBSERVER; set => Stored.DBSERVER = value; }

        public string DbPort { get => Stored.DBPORT; set => Stored.DBPORT = value; }

        public string DbName { get => Stored.DBNAME; set => Stored.DBNAME = value; }

        public string DbUser { get => Stored.DBUSER; set => Stored.DBUSER = value; }

        public string DbPassword { get => Stored.DBPASSWORD; set => Stored.DBPASSWORD = value; }

        public bool UseSsl { get => Stored.SSL; set => Stored.SSL = value; }

        /// <summary>File database (OLE DB) of the program.</summary>
        public string DatabasePath { get => Stored.DBPATH; set => Stored.DBPATH = value; }

        /// <summary>Root of the file store (the console's fmpath).</summary>
        public string DataRootFolder { get => Stored.FMPATH; set => Stored.FMPATH = value; }

        /// <summary>True while a replica of the file database is in use instead of DatabasePath.</summary>
        public bool IsReplicaEnabled => !string.IsNullOrEmpty(Stored.REPLICADBPATH);

        public string ActiveDatabasePath() => IsReplicaEnabled ? Stored.REPLICADBPATH : DatabasePath;

        public void SaveReplicaPath(string path)
        {
            Stored.REPLICADBPATH = path;
            Stored.Save();
        }

        public void ClearReplicaPath() => SaveReplicaPath(string.Empty);

        public void LoadSettings() => Stored.Reload();

        public void SaveAll() => Stored.Save();

        /// <summary>True when an HTTP request to the address gets an answer.</summary>
        public static bool CheckConnection(string url)
        {
            try
            {
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                request.Method = "HEAD";
                request.Timeout = instance.D();
                using (request.GetResponse())
                {
                    return true;
                }
            }
            catch (WebException ex)
            {
                return ex.Response != null;
            }
        }

        /// <summary>Folder of the program's files.</summary>
        public string BinaryFolder() => AppDomain.CurrentDomain.BaseDirectory;

        public string ExeDataFolder() => BinaryFolder();

        /// <summary>Folder of the user's settings file.</summary>
        public string UserDataFolder() => Path.GetDirectoryName(XmlSettingsProvider.GetSettingsFilePath());

        public string UserFolder() => UserDataFolder();

        public string AppConfigPath() => XmlSettingsProvider.GetSettingsFilePath();

        public string TempFolder() => Path.GetTempPath();

        /// <summary>The file store root the documents are kept under.</summary>
        public string ActiveFolder() => DataRootFolder;

        public string SharedFolder() => DataRootFolder;

        public string ReportsFolder() => DataRootFolder;

        public string BackupFolder(bool create)
        {
            string folder = UserDataFolder();
            if (create && !Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
            return folder;
        }

        public IWebProxy Proxy
        {
            get
            {
                if (UseSystemProxy || string.IsNullOrEmpty(ProxyHost))
                {
                    return WebRequest.GetSystemWebProxy();
                }
                WebProxy proxy = new WebProxy(ProxyHost, ProxyPort);
                if (UseProxyCredentials)
                {
                    proxy.Credentials = new NetworkCredential(ProxyUser, ProxyPassword);
                }
                return proxy;
            }
        }

        /// <summary>Minutes between automatic saves; passed by reference to the news client.</summary>
        public int AutoSaveInterval;

        public DateTime NextCheckDate { get; set; }

        public object PreviewFontModel { get; set; }

        /// <summary>Addresses of the services, set from the settings of the run.</summary>
        public string ServiceAddressValue { get; set; }

        public string ServiceAddress() => ServiceAddressValue;

        public string AnalyticsUrlValue { get; set; }

        public string AnalyticsUrl() => AnalyticsUrlValue;

        /// <summary>
        /// Address of the datamart. The console receives it as its datamarturl argument and keeps
        /// it in SupportPhone (ExchangeProgram.ApplyConnectionSettings); the exchange reads it here.
        /// </summary>
        public string DatamartUrl() => SupportPhone;

        public string LicenseServerUrl { get; set; }

        public string b() => LicenseServerUrl;

        public string ApiBaseUrl { get; set; }

        public string SessionKey { get; set; }

        /// <summary>Timeout of web requests, in milliseconds.</summary>
        public int RequestTimeout { get; set; } = 100000;

        public int D() => RequestTimeout;

        public bool AllowAutoBackup { get; set; }
        public bool AllowAutoUpdate { get; set; }
        public bool AllowCopy { get; set; }
        public bool AllowDelete { get; set; }
        public bool AllowDragDrop { get; set; }
        public bool AllowExport { get; set; }
        public bool AllowImport { get; set; }
        public bool AllowInlineEdit { get; set; }
        public bool AllowLocking { get; set; }
        public bool AllowMultiSelect { get; set; }
        public bool AllowOfflineMode { get; set; }
        public bool AllowPaste { get; set; }
        public bool AllowPrint { get; set; }
        public bool AllowRedo { get; set; }
        public bool AllowRemoteSync { get; set; }
        public bool AllowRollback { get; set; }
        public bool AllowSharedAccess { get; set; }
        public bool AllowTelemetry { get; set; }
        public bool AllowUndo { get; set; }
        public bool AllowVersioning { get; set; }
        public bool CheckUpdatesOnStart { get; set; }
        public bool RequireApproval { get; set; }
        public bool RequireArchive { get; set; }
        public bool RequireReview { get; set; }
        public bool RequireSignature { get; set; }
        public bool RequireStamp { get; set; }
        public bool ShowAnnotations { get; set; }
        public bool ShowAttachments { get; set; }
        public bool ShowAuditPanel { get; set; }
        public bool ShowBookmarks { get; set; }
        public bool ShowColumnHeaders { get; set; }
        public bool ShowComments { get; set; }
        public bool ShowConfirmDialogs { get; set; }
        public bool ShowDebugPanel { get; set; }
        public bool ShowDemoBanner { get; set; }
        public bool ShowEvronoButton { get; set; }
        public bool ShowFavorites { get; set; }
        public bool ShowFilters { get; set; }
        public bool ShowFooterRow { get; set; }
        public bool ShowFormFields { get; set; }
        public bool ShowGridLines { get; set; }
        public bool ShowGroupings { get; set; }
        public bool ShowHeaderRow { get; set; }
        public bool ShowHelpPanel { get; set; }
        public bool ShowHistory { get; set; }
        public bool ShowLayers { get; set; }
        public bool ShowLegacyPanel { get; set; }
        public bool ShowLicenseWarning { get; set; }
        public bool ShowLogPanel { get; set; }
        public bool ShowMigrationNotice { get; set; }
        public bool ShowNavigator { get; set; }
        public bool ShowNotes { get; set; }
        public bool ShowOutline { get; set; }
        public bool ShowPrintPreview { get; set; }
        public bool ShowPropertyGrid { get; set; }
        public bool ShowRecentList { get; set; }
        public bool ShowSearchBar { get; set; }
        public bool ShowSidePanel { get; set; }
        public bool ShowStatusIcons { get; set; }
        public bool ShowSummary { get; set; }
        public bool ShowThumbnails { get; set; }
        public bool ShowTooltips { get; set; }
        public bool ShowTrialBanner { get; set; }
        public bool ShowWelcome { get; set; }
        public bool ShowWelcomeScreen { get; set; }
        public bool UseAntialiasing { get; set; }
        public bool UseCompactLayout { get; set; }
        public bool UseCompression { get; set; }
        public bool UseDarkTheme { get; set; }
        public bool UseDefaultCulture { get; set; }
        public bool UseHeaderFooter { get; set; }
        public bool UseHighContrast { get; set; }
        public bool UseLargeIcons { get; set; }
        public bool UseLegacyFormat { get; set; }
        public bool UseMailSsl { get; set; }
        public bool UseNextCheck { get; set; }
        public bool UseProxyCredentials { get; set; }
        public bool UseRoundedCorners { get; set; }
        public bool UseSignatureStamp { get; set; }
        public bool UseSignerCourier { get; set; }
        public bool UseSignerHighlight { get; set; }
        public bool UseSignerPost { get; set; }
        public bool UseSystemProxy { get; set; }
        public bool job { get; set; }
        public string DatamartServiceUrl { get; set; }
        public string DefaultPacketFolder { get; set; }
        public string DefaultTemplateFolder { get; set; }
        public string DefaultUserFolder { get; set; }
        public string EfrsbServiceUrl { get; set; }
        public string FolderPath { get; set; }
        public string FullVersion { get; set; }
        public string LastErrorText { get; set; }
        public string ModuleFolderName { get; set; }
        public string PacketPrefix { get; set; }
        public string PacketReportFolder { get; set; }
        public string PacketSourcePort { get; set; }
        public string PacketSuffix { get; set; }
        public string PreviewFontName { get; set; }
        public string ProxyHost { get; set; }
        public string ProxyPassword { get; set; }
        public string ProxyUser { get; set; }
        public string SecondaryFolder { get; set; }
        public string ServiceUrl { get; set; }
        public string SignerFooterText { get; set; }
        public string SignerName { get; set; }
        public string SupportFax { get; set; }
        public string SupportPhone { get; set; }
        public string SupportWebsite { get; set; }
        public int AutoSaveMinutes { get; set; }
        public int FontSizeIndex { get; set; }
        public int FontSizeLarge { get; set; }
        public int FontSizeNormal { get; set; }
        public int FontSizeSmall { get; set; }
        public int FooterDistance { get; set; }
        public int HeaderDistance { get; set; }
        public int MarginBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int ProxyPort { get; set; }
        public int WindowHeight { get; set; }
        public int WindowLeft { get; set; }
        public int WindowTop { get; set; }
        public int WindowWidth { get; set; }
        public int ZoomPercent { get; set; }
    }
}
