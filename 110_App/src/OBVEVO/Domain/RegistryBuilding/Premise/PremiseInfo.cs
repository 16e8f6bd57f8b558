/*
 * Describes a premise and turns it into Russian display text. ToString builds a short label from
 * the type, number and area, while ToRegistryFormulation builds a longer phrase that also lists
 * floor, section, entrance and share. Both take the type label from the GetStringName extension
 * and use a room-count phrase instead for flats. PremiseTypeHelper.ParsePremiseType maps those
 * same labels back to enum values, ignoring letter case.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using static OBVEVO.Domain.RegistryBuilding.Premise.PremiseTypeHelper;

namespace OBVEVO.Domain.RegistryBuilding.Premise
{
    /// <summary>
    /// Свойства объекта долевого строительства
    /// </summary>
    public class PremiseInfo
    {
        /// <summary>
        /// Тип объекта
        /// </summary>
        [JsonProperty("premiseType")]
        public PremiseTypeEnum PremiseType { get; set; }

        /// <summary>
        /// Количество комнат
        /// </summary>
        [JsonProperty("roomCount")]
        public int? RoomCount { get; set; }

        /// <summary>
        /// Этаж
        /// </summary>
        [JsonProperty("floor")]
        public string Floor { get; set; }

        /// <summary>
        /// Секция
        /// </summary>
        [JsonProperty("section")]
        public string Section { get; set; }

        /// <summary>
        /// Подъезд
        /// </summary>
        [JsonProperty("entrance")]
        public string Entrance { get; set; }

        /// <summary>
        /// Объект согласно проектной документации
        /// </summary>
        [JsonProperty("premiseNumber")]
        public string PremiseNumber { get; set; }

        /// <summary>
        /// Доля в помещении
        /// </summary>
        [JsonProperty("part")]
        public string Part { get; set; }

        /// <summary>
        /// Предполагаемая (проектная) общая площадь
        /// </summary>
        [JsonProperty("area")]
        public float? Area { get; set; }

        /// <summary>
        /// Цена по договору (документально подтвержденный размер ущерба)
        /// </summary>
        [JsonProperty("contractCost")]
        public decimal? ContractCost { get; set; }

        /// <summary>
        /// Рыночная стоимость объекта
        /// </summary>
        [JsonProperty("marketCost")]
        public decimal? MarketCost { get; set; }

        /// <summary>
        /// Дата актуальности рыночной стоимости объекта
        /// </summary>
        [JsonProperty("marketCostDate")]
        public string MarkerCostDate { get; set; }

        /// <summary>
        /// Worked example: Flat, RoomCount 2, PremiseNumber "15", Area 45.5 gives "2-комнатная
        /// квартира № 15, 45.5 кв.м.", with the decimal separator taken from the current culture.
        /// </summary>
        public override string ToString()
        {
            List<string> partList = new List<string>();

            string premiseTypeAndNumber = string.Empty;

            // Only a flat with a positive room count gets the count phrase; a flat whose room
            // count is null or 0 falls through to the generic "Квартира" label.
            if (PremiseType == PremiseTypeEnum.Flat && RoomCount.HasValue && RoomCount.Value > 0)
            {
                premiseTypeAndNumber = RoomCount.ToString() + "-комнатная квартира";
            }
            else if (PremiseType != PremiseTypeEnum.None)
            {
                // GetStringName throws for any enum value it has no case for, so a new
                // PremiseTypeEnum member needs a case there before it reaches this line.
                premiseTypeAndNumber = PremiseType.GetStringName();
            }

            if (!string.IsNullOrEmpty(PremiseNumber))
            {
                // The space is added only when a type label exists, so a premise with a number
                // alone yields "№ 15" with no leading space.
                if (!string.IsNullOrEmpty(premiseTypeAndNumber))
                    premiseTypeAndNumber += ' ';

                premiseTypeAndNumber += "№ " + PremiseNumber;
            }

            if (!string.IsNullOrEmpty(premiseTypeAndNumber))
                partList.Add(premiseTypeAndNumber);

            // A null area or one of zero or less is left out. The float is printed with the
            // current culture, so 45.5 may come out as "45,5".
            if (Area.HasValue && Area.Value > 0)
            {
                partList.Add(Area.ToString() + " кв.м.");
            }

            // Returns an empty string when there is no type, no number and no positive area.
            if (partList.Count == 0)
                return string.Empty;

            return string.Join(", ", partList);
        }

        /// <summary>
        /// Преобразовать данные о помещении в формулировку для реестра
        /// </summary>
        /// <returns></returns>
        public string ToRegistryFormulation()
        {
            // Parts are joined with commas, while the type text is kept apart so that it precedes
            // them, separated by a single space.
            var parts = new List<string>();

            if (!string.IsNullOrEmpty(PremiseNumber))
                parts.Add($"№ {PremiseNumber}");

            if (Area.HasValue && Area.Value > 0)
                parts.Add($"общей площадью {Area} кв.м.");

            if (!string.IsNullOrEmpty(Floor))
                parts.Add("этаж: " + Floor);

            if (!string.IsNullOrEmpty(Section))
                parts.Add("секция " + Section);

            if (!string.IsNullOrEmpty(Entrance))
                parts.Add("подъезд " + Entrance);

            if (!string.IsNullOrEmpty(Part))
                parts.Add("размер доли " + Part);

            // Stays null for PremiseTypeEnum.None, so a premise with no type begins directly with
            // its first part.
            string premiseType = null;

            if (PremiseType == PremiseTypeEnum.Flat && RoomCount.HasValue && RoomCount.Value > 0)
                premiseType = RoomCount.ToString() + "-комнатная квартира";

            else if (PremiseType != PremiseTypeEnum.None)
                premiseType = PremiseType.GetStringName();

            // Returns an empty string when there is neither a type nor any part.
            if (parts.Count == 0 && premiseType == null)
                return string.Empty;

            string premiseBuilder = string.Empty;

            if (!string.IsNullOrEmpty(premiseType))
                premiseBuilder = $"{premiseType} ";

            premiseBuilder += string.Join(", ", parts);

            // premiseBuilder is never empty here: the check above guarantees a part or a type, and
            // a non-null type is never empty because None is excluded. Example: with no type and
            // Area 40, "общей площадью 40 кв.м." becomes "Общей площадью 40 кв.м.". A leading "№"
            // has no upper-case form and is left unchanged.
            if (char.IsUpper(premiseBuilder[0]))
                return premiseBuilder;

            char[] premiseArray = premiseBuilder.ToCharArray();
            premiseArray[0] = char.ToUpper(premiseArray[0]);

            return new string(premiseArray);
        }
    }

    /// <summary>
    /// Хелпер для перечисления типов объектов долестроительства
    /// </summary>
    public static class PremiseTypeHelper
    {
        /// <summary>
        /// Returns the Russian label for each listed type and an empty string for None. Any other
        /// value throws NotImplementedException.
        /// </summary>
        public static string GetStringName(this PremiseTypeEnum premiseType)
        {
            switch (premiseType)
            {
                case PremiseTypeEnum.None:
                    return string.Empty;

                case PremiseTypeEnum.Flat:
                    return "Квартира";

                case PremiseTypeEnum.Room:
                    return "Комната";

                case PremiseTypeEnum.NonResidential:
                    return "Нежилое помещение";

                case PremiseTypeEnum.ParkingSpace:
                    return "Машино-место";

                case PremiseTypeEnum.Storeroom:
                    return "Кладовая";

                default:
                    throw new NotImplementedException($"Тип помещения { premiseType } не реализован!");
            }
        }

        public static PremiseTypeEnum ParsePremiseType(string premiseType)
        {
            // A null argument throws on ToLower. Input is lowercased with the current culture
            // before matching, so "Квартира" and "КВАРТИРА" both map to Flat, and each label
            // GetStringName returns parses back to its own value.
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

                // Any text not listed, including the empty string, gives None rather than an
                // error.
                default:
                    return PremiseTypeEnum.None;
            }
        }
    }
}
