/*
 * Holds one real-estate object's JSON fields and builds two Russian descriptions from them.
 * ToString gives a short label made of the type or room-count label, the number and the area.
 * ToRegistryFormulation puts the type label first, then the number, area, floor, section, entrance
 * and share, and capitalizes the first letter. Both get type names from GetStringName, so a type
 * value that has no case there throws.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.RegistryBuilding.Premise
{
    /// <summary>
    /// Модель объекта недвижимости для импорта в ГИС УДЗ
    /// </summary>
    public class PremiseInfo
    {
        
        [JsonProperty("premiseType")]
        public PremiseTypeEnum PremiseType { get; set; }

        /// <summary>
        /// Only a value above zero, and only for Flat, yields a label such as "2-комнатная
        /// квартира"; null or zero falls back to the plain type name.
        /// </summary>
        [JsonProperty("roomCount")]
        public int? RoomCount { get; set; }

        /// <summary>
        /// Floor, Section, Entrance and Part are printed only by ToRegistryFormulation, and each is
        /// skipped when null or empty.
        /// </summary>
        [JsonProperty("floor")]
        public string Floor { get; set; }

        [JsonProperty("section")]
        public string Section { get; set; }

        [JsonProperty("entrance")]
        public string Entrance { get; set; }

        [JsonProperty("premiseNumber")]
        public string PremiseNumber { get; set; }

        [JsonProperty("part")]
        public string Part { get; set; }

        /// <summary>
        /// Shown only when greater than zero, formatted with the current culture.
        /// </summary>
        [JsonProperty("area")]
        public float? Area { get; set; }

        [JsonProperty("contractCost")]
        public decimal? ContractCost { get; set; }

        [JsonProperty("marketCost")]
        public decimal? MarketCost { get; set; }

        /// <summary>
        /// Дата оценки рыночной стоимости объекта недвижимости (дд.мм.гггг)
        /// </summary>
        [JsonProperty("marketCostDate")]
        public string MarkerCostDate { get; set; }


        /// <summary>
        /// Example: Flat, RoomCount 2, PremiseNumber "15" and Area 54 give "2-комнатная квартира №
        /// 15, 54 кв.м."; type None with no number and no area gives an empty string.
        /// </summary>
        public override string ToString()
        {
            var strings = new System.Collections.Generic.List<string>();

            string strPremiseType = string.Empty;
            //Если квартира
            if (PremiseType == PremiseTypeEnum.Flat)
            {
                if(RoomCount.HasValue)
                {
                    if (RoomCount.Value > 0)
                    {
                        strPremiseType = $"{RoomCount.ToString()}-комнатная квартира";
                    }
                }                
            }

            // Reached for non-flat types and for flats without a positive room count; None adds no
            // label.
            if (string.IsNullOrEmpty(strPremiseType) && PremiseType != PremiseTypeEnum.None)
            {
                strPremiseType = PremiseType.GetStringName();
            }

            //Добавляем номер
            if (!string.IsNullOrEmpty(PremiseNumber))
            {
                // The space goes in only when a label comes before the number, so a bare number
                // reads "№ 15".
                if (!string.IsNullOrEmpty(strPremiseType))
                    strPremiseType += " ";

                strPremiseType += "№ " + PremiseNumber;
            }

            //Добавляем тип объекта + номер
            if (!string.IsNullOrEmpty(strPremiseType))
                strings.Add(strPremiseType);

            //Добавляем площадь
            if (Area.HasValue)
            {
                if (Area.Value > 0)
                {
                    strings.Add($"{Area.ToString()} кв.м.");
                }
            }

            if (strings.Count == 0)
                return string.Empty;

            return string.Join(", ", strings);
        }

        /// <summary>
        /// Parts after the type label are joined with commas, but the label itself is attached with
        /// a space. Example: Flat, RoomCount 0, PremiseNumber "7" and Floor "3" give "Квартира № 7,
        /// этаж: 3".
        /// </summary>
        public string ToRegistryFormulation()
        {
            var strings = new System.Collections.Generic.List<string>();

            //Добавляем номер
            if (!string.IsNullOrEmpty(PremiseNumber))
            {
                strings.Add($"№ {PremiseNumber}");
            }

            //Добавляем площадь
            if (Area.HasValue)
            {
                if (Area.Value > 0)
                {
                    strings.Add($"общей площадью {Area.ToString()} кв.м.");
                }
            }

            //добавляем этаж
            if (!string.IsNullOrEmpty(Floor))
            {
                strings.Add($"этаж: {Floor}");
            }

            //добавляем секцию
            if (!string.IsNullOrEmpty(Section))
            {
                strings.Add($"секция {Section}");
            }

            //добавляем подъезд
            if (!string.IsNullOrEmpty(Entrance))
            {
                strings.Add($"подъезд {Entrance}");
            }

            //добавляем размер доли
            if (!string.IsNullOrEmpty(Part))
            {
                strings.Add($"размер доли {Part}");
            }

            // Starts as null rather than empty because the checks below treat null as no type
            // label.
            string strPremiseType = null;
            //Если квартира
            if (PremiseType == PremiseTypeEnum.Flat)
            {
                if (RoomCount.HasValue)
                {
                    if (RoomCount.Value > 0)
                    {
                        strPremiseType = $"{RoomCount.ToString()}-комнатная квартира";
                    }
                }

            }
            
            if(strPremiseType == null && PremiseType != PremiseTypeEnum.None)
            {
                strPremiseType = PremiseType.GetStringName();
            }

            //Возвращаем пусто, если не тип не указан, не заполнен объект
            if (strings.Count == 0 && strPremiseType == null)
                return string.Empty;

            //Если не заполнено, то будет пробел перед номером, проверка здесь, чтобы не делать условие через if
            string strResult = string.Empty;
            // Any label set above is non-empty, so from here strResult has at least one character.
            if (!string.IsNullOrEmpty(strPremiseType))
            {
                strResult = strPremiseType + " ";
            }

            //Добавляем остальные параметры
            strResult += string.Join(", ", strings);

            //Если первый символ большой, то возвращаем 
            if (char.IsUpper(strResult[0]))
                return strResult;

            //Приоритетная буква заглавная, чтобы соблюсти правила русского языка
            char[] cTemp = strResult.ToCharArray();
            // Example: type None with only Floor "3" gives "этаж: 3", which is returned as "Этаж:
            // 3"; a leading "№" is not changed by ToUpper.
            cTemp[0] = char.ToUpper(cTemp[0]);
            return new string(cTemp);
        }
    }    
}
