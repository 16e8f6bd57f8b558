using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;
using System.Collections.Generic;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund
{
    /// <summary>
    /// Объект "Данные о кредиторе"
    /// </summary>
    public class ExtractFundCreditorData
    {
        #region Свойства json

        /// <summary>
        /// ФИО/Наименование кредитора
        /// </summary>
        [JsonProperty("creditorName")]
        public string CreditorName { get; set; }

        /// <summary>
        /// Является ли кредитор физ. лицом
        /// </summary>
        [JsonProperty("isPerson")]
        public bool IsPerson { get; set; }

        /// <summary>
        /// Тип паспорта (код справочника: PASSPORT_TYPE_UDZ)
        /// </summary>
        [JsonProperty("passportType")]
        public string PassportType { get; set; }

        /// <summary>
        /// Данные о паспорте
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; }

        /// <summary>
        /// Адрес для контактов
        /// </summary>
        [JsonProperty("addressFact")]
        public string AddressFact { get; set; }

        /// <summary>
        /// Адрес на регистрации
        /// </summary>
        [JsonProperty("addressPost")]
        public string AddressPost { get; set; }

        /// <summary>
        /// email
        /// </summary>
        [JsonProperty("email")]
        public string Email { get; set; }

        /// <summary>
        /// Заявленные о долевом строительстве (ДДУ)
        /// </summary>
        [JsonProperty("buildingClaims")]
        public List<ExtractFundBuildingClaim> BuildingClaims
        {
            // Starts as an empty list so creditors with no "buildingClaims" in the JSON still
            // iterate safely. An explicit null in the JSON replaces the list with null.
            get { return _buildingClaims; }
            set { _buildingClaims = value; }
        }
        private List<ExtractFundBuildingClaim> _buildingClaims = new List<ExtractFundBuildingClaim>();
        #endregion
    }
}
