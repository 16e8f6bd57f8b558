using Newtonsoft.Json;

namespace OBVEVO.Data.CS.BuildingDeveloper.Premise
{
    using Domain.RegistryBuilding.Premise;

    /// <summary>
    /// Модель информации о помещении и формулировка помещения
    /// </summary>
    public class PremiseFormInfo : PremiseInfo
    {
        /// <summary>
        /// Формулировка помещения
        /// </summary>
        [JsonProperty("formulation")]
        public string Formulation { get; set; }
    }

    /// <summary>
    /// Хелпер для получения только информации о помещении, без формулировки
    /// </summary>
    public static class PremiseFormInfoHelper
    {
        /// <summary>
        /// Возвращает только информацию о помещении, без формулировки
        /// </summary>
        /// <param name="premiseFormInfo"></param>
        /// <returns></returns>
        public static PremiseInfo GetOnlyPremiseInfo(this PremiseFormInfo premiseFormInfo)
        {
            // The copy is shallow, and Formulation is deliberately left out.
            return new PremiseInfo
            {
                PremiseType = premiseFormInfo.PremiseType,
                RoomCount = premiseFormInfo.RoomCount,
                Floor = premiseFormInfo.Floor,
                Section = premiseFormInfo.Section,
                Entrance = premiseFormInfo.Entrance,
                PremiseNumber = premiseFormInfo.PremiseNumber,
                Part = premiseFormInfo.Part,
                Area = premiseFormInfo.Area,
                ContractCost = premiseFormInfo.ContractCost,
                MarketCost = premiseFormInfo.MarketCost,
                MarkerCostDate = premiseFormInfo.MarkerCostDate
            };
        }
    }
}
