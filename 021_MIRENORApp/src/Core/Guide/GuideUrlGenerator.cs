using GARTARO.License;
using System.Text;

namespace MIRENOR.App.Core.Guide
{
    /// <summary>
    /// Генератор URL-ов на страницы помощи.
    /// </summary>
    internal class GuideUrlGenerator
    {
        /// <summary>
        /// Объект лицензионных данных.
        /// </summary>
        private static GARTARO.License.License _license;

        /// <summary>
        /// Сгенерировать URL для перехода на указанную страницу помощи.
        /// </summary>
        /// <param name="urlId">Идентификатор страницы.</param>
        /// <returns>Строка с URL для перехода на страницу.</returns>
        public static string GenerateUrl(GuidesUrls urlId)
        {
            // The licence file is read once per process and kept in a static field; a changed file
            // is not picked up until restart.
            if (_license == null)
            {
                LoadLicense();
            }

            StringBuilder sb = new StringBuilder();

            // Base URL
            sb.AppendFormat("{0}/ama.php?id={1}", BASE_INSTRUCTION_URL, (int)urlId);

            // license parameters
            if (!string.IsNullOrEmpty(_license.Version))
            {
                // Values are appended without URL encoding, so they must not contain "&" or "="
                // characters.
                sb.AppendFormat("&version={0}", _license.Version);
            }
            if (!string.IsNullOrEmpty(_license.Edition))
            {
                sb.AppendFormat("&edition={0}", _license.Edition.ToLower());
            }
            if (!string.IsNullOrEmpty(_license.LicenseId))
            {
                // The licence identifier is passed in the link as the token parameter.
                sb.AppendFormat("&token={0}", _license.LicenseId);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Загрузить объект лицензии.
        /// </summary>
        private static void LoadLicense()
        {
            LicenseFileReader reader = new LicenseFileReader();
            _license = reader.ReadLicense();
        }

        /// <summary>
        /// Базовый URL-адрес разделов помощи по LORDATEC.
        /// </summary>
        private const string BASE_INSTRUCTION_URL = "https://help.example";
    }
}
