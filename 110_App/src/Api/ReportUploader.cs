/*
 * Provides one shared instance, created on first use. Configure stores a version and a message,
 * joined from contract number and description, in static fields.
 */
using App.Resources;
using log4net;

namespace Api
{
    public class ReportUploader
    {
        #region Поля

        private static log4net.ILog logger = log4net.LogManager.GetLogger(typeof(ReportUploader));

        private static string message;
        private static string version;
        private static ReportUploader instance;

        #endregion

        #region Методы

        /// <summary>
        /// Creates the instance on the first call and returns that same instance on later calls.
        /// </summary>
        public static ReportUploader GetInstance()
        {
            if (instance == null)
            {
                instance = new ReportUploader();
            }
            return instance;
        }

        public void Configure(string versionValue, string contractNumber, string description)
        {
            // The message is contractNumber, a string-table separator, then description; a null
            // part becomes empty in the concatenation.
            message = contractNumber + StringTable.x() + description;
            version = versionValue;
        }

        public void Reset(string value)
        {
        }

        public void Track(string first, string second, string third)
        {
        }

        public void Flush(string first, string second)
        {
        }

        #endregion
    }
}
