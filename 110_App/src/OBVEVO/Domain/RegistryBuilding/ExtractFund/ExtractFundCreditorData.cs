using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;
using System.Collections.Generic;

namespace OBVEVO.Domain.RegistryBuilding.ExtractFund
{
    /// <summary>
    /// Требования по помещению
    /// </summary>
    public class ExtractFundBuildingClaim : ExtractFundClaim
    {
        /// <summary>
        /// Информация об остатке требования
        /// </summary>
        [JsonProperty("rest")]
        public string Rest { get; set; }

        /// <summary>
        /// Основание возникновения требования
        /// </summary>
        [JsonProperty("reason")]
        public string Reason { get; set; }

        /// <summary>
        /// Данные о помещении
        /// </summary>
        [JsonProperty("premiseData")]
        public ExtractFundPremiseData PremiseData { get; set; }

        /// <summary>
        /// Денежные требования по ДДУ
        /// </summary>
        [JsonProperty("monetaryClaims")]
        public List<ExtractFundClaim> MonetaryClaims { get; set; } = new List<ExtractFundClaim>();
    }

    /// <summary>
    /// Требования
    /// </summary>
    public class ExtractFundClaim
    {
        /// <summary>
        /// Вид требования
        /// </summary>
        [JsonProperty("kind")]
        public string Kind { get; set; }

        /// <summary>
        /// Сумма 
        /// </summary>
        [JsonProperty("sum")]
        public string Sum { get; set; }
    }

    /// <summary>
    /// Информация о кредиторе реестра помещений
    /// </summary>
    public class ExtractFundCreditorData
    {
        /// <summary>
        /// Наименование кредитора
        /// </summary>
        [JsonProperty("creditorName")]
        public string CreditorName { get; set; }

        /// <summary>
        /// Кредитор является физ. лицом
        /// </summary>
        [JsonProperty("isPerson")]
        public bool IsPerson { get; set; }

        /// <summary>
        /// Тип паспортных данных
        /// </summary>
        [JsonProperty("passportType")]
        public string PassportType { get; set; }

        /// <summary>
        /// Паспортные данные
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; }

        /// <summary>
        /// Фактический адрес проживания
        /// </summary>
        [JsonProperty("addressFact")]
        public string AddressFact { get; set; }

        /// <summary>
        /// Почтовый адрес
        /// </summary>
        [JsonProperty("addressPost")]
        public string AddressPost { get; set; }

        /// <summary>
        /// Адрес электронной почты
        /// </summary>
        [JsonProperty("email")]
        public string Email { get; set; }

        /// <summary>
        /// Реестры требований по помещениям
        /// </summary>
        [JsonProperty("buildingClaims")]
        public List<ExtractFundBuildingClaim> BuildingClaims { get; set; } = new List<ExtractFundBuildingClaim>();
    }
}
