namespace Licensing
{
    internal static class ResourceKeys
    {
        public static string ValidateKey =>
            CryptConstants.DownLoad;

        public static string ActivateKey =>
            CryptConstants.OperatorList;

        public static string DeactivateKey =>
            CryptConstants.RegisterOperator;

        public static string CheckKey =>
            CryptConstants.CheckNewPath;

        public static string RefreshKey =>
            CryptConstants.GetActionLog;

        public static string RegisterKey =>
            CryptConstants.PostActionLog;

        public static string StatusKey =>
            CryptConstants.GetArmPath;

        public static string UpdateKey =>
            CryptConstants.UpdateSeedProperties;

        public static string QueryKey =>
            CryptConstants.GetSeedProperties;

        public static string TrialKey =>
            CryptConstants.GetActiveVersion;

        public static string ReportKey =>
            CryptConstants.GetFileStoreFilters;

        public static string ProfileKey =>
            CryptConstants.CheckDSPackage;

        public static string LicenseKey =>
            CryptConstants.GetMIDList;

        public static string ProductKey =>
            CryptConstants.CheckControlFile;

        public static string HeartbeatKey =>
            CryptConstants.GetPath;

        public static string ClientInfoKey =>
            CryptConstants.PostEFPathPIType;

        public static string SubmitKey =>
            CryptConstants.GetPathPI;

        public static string UploadKey =>
            CryptConstants.PostEFPathPI;

        public static string ReleaseKey =>
            CryptConstants.GetPathPR;

        public static string EncryptedLicenseKey =>
            CryptConstants.MappingConfig;

        public static string LogKey =>
            CryptConstants.CheckImportSIDStatus;

        public static string SettingsKey =>
            CryptConstants.Gson;

        public static string SessionKey =>
            CryptConstants.PostSeedAccess;
    }
}
