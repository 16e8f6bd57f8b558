using System.Data.SqlClient;

using OBVEVO.Domain;

using GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core
{
    /// <summary>
    /// Holds process-wide static data read once, on first access to the type.
    /// </summary>
    public class ReferenceDataCache
    {
        /// <summary>Содержимое файла сертификата с подчищенными данными для генерации файла Word</summary>
        public static string LicenceContract { get; } = ReferenceDataCacheController.ReadContractAMA();
    }
}
