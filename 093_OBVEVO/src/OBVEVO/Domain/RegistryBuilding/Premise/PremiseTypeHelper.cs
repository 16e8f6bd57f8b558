/*
 * Converts between PremiseTypeEnum values and their Russian display names in both directions.
 * GetStringName and ParsePremiseType use the same five names, so parsing the name returned for any
 * of those types gives back that type.
 */
using System;

namespace OBVEVO.Domain.RegistryBuilding.Premise
{
    public static class PremiseTypeHelper
    {
        /// <summary>
        /// Получает строковое название из значения
        /// </summary>
        /// <param name="premiseType">Значение типа помещения</param>
        /// <returns>Строковое название</returns>
        public static string GetStringName(this PremiseTypeEnum premiseType)
        {
            // None maps to an empty string; any other value without a case throws
            // NotImplementedException.
            switch (premiseType)
            {
                case PremiseTypeEnum.None: return string.Empty;
                case PremiseTypeEnum.Flat: return "Квартира";
                case PremiseTypeEnum.Room: return "Комната";
                case PremiseTypeEnum.NonResidential: return "Нежилое помещение";
                case PremiseTypeEnum.ParkingSpace: return "Машино-место";
                case PremiseTypeEnum.Storeroom: return "Кладовая";
                default: throw new NotImplementedException($"Тип помещения {premiseType.ToString()} не реализован!");
            }
        }

        public static PremiseTypeEnum ParsePremiseType(string premiseType)
        {
            // Matching ignores case through ToLower with the current culture; a null argument
            // fails at this call.
            switch (premiseType.ToLower())
            {
                case "квартира":
                    return PremiseTypeEnum.Flat;
                case "комната":
                    return PremiseTypeEnum.Room;
                case "нежилое помещение":
                    return PremiseTypeEnum.NonResidential;
                case "машино-место":
                    return PremiseTypeEnum.ParkingSpace;
                case "кладовая":
                    return PremiseTypeEnum.Storeroom;
                // Any text that is not recognized maps to None instead of throwing.
                default:
                    return PremiseTypeEnum.None;
            }
        }
    }
}
