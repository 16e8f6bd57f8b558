/*
 * Converts a PremiseForm to a plain PremiseInfo by copying premise fields. It also holds a private
 * check for whether a value is present.
 */
using App.Browsing;
using OBVEVO.Domain.RegistryBuilding.Premise;

namespace App.DocumentScanning
{
    public static class PremiseExtensions
    {
        /// <summary>
        /// Copies the eleven listed properties into a new PremiseInfo; Formulation is not carried
        /// over.
        /// </summary>
        public static PremiseInfo ToPremiseInfo(this PremiseForm premiseInfo)
        {
            return new PremiseInfo
            {
                PremiseType = premiseInfo.PremiseType,
                RoomCount = premiseInfo.RoomCount,
                Floor = premiseInfo.Floor,
                Section = premiseInfo.Section,
                Entrance = premiseInfo.Entrance,
                PremiseNumber = premiseInfo.PremiseNumber,
                Part = premiseInfo.Part,
                Area = premiseInfo.Area,
                ContractCost = premiseInfo.ContractCost,
                MarketCost = premiseInfo.MarketCost,
                MarkerCostDate = premiseInfo.MarkerCostDate
            };
        }
    }

    public static class LambdaCaches
    {
        /// <summary>
        /// False for null and for empty or whitespace-only strings; any other value, even a value
        /// type's default such as 0, counts as present.
        /// </summary>
        private static bool IsNonEmpty<TValue>(TValue value)
        {
            if (value == null) return false;
            string text = value as string;
            return text == null || !string.IsNullOrWhiteSpace(text);
        }
    }
}
