using Newtonsoft.Json;
using System;

using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.PacketRequest
{

    /// <summary>
    /// Объект с информацией об основании (назначения) доверительного управления
    /// </summary>
    public class FoundationInfo
    {
        /// <summary>
        /// Тип основания
        /// </summary>
        [JsonProperty("foundationType")]
        public FoundationType FoundationType { get; set; }
        
        /// <summary>
        /// Строковое представление типа основания для отображения 
        /// </summary>
        [JsonIgnore]
        public string FoundationTypeText
        {
            get
            {
                // None and any unknown value give an empty string, so callers can test for empty
                // to skip the phrase.
                switch (FoundationType)
                {
                    case FoundationType.LawAct: return "на основании акта органа опеки и попечительства о назначении опекуна или попечителя";
                    case FoundationType.Contract: return "на основании договора доверительного управления имуществом, заключенного с попечителем";
                    case FoundationType.Will: return "на основании завещания об учреждении доверительного управления имуществом с назначением попечителя";
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Реквизиты назначения
        /// </summary>
        [JsonProperty("appointmentReqvisits")]
        public string AppointmentReqvisits { get; set; } = string.Empty;
        
        /// <summary>
        /// Дата назначения
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("appointmentDate")]
        public DateTime? AppointmentDate { get; set; }

        /// <summary>
        /// Дата окончания действия документа
        /// </summary>
        [JsonProperty("effectiveTo")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? EffectiveToDate { get; set; } // дата окончания действия документа

        /// <summary>
        /// Кем и когда назначен
        /// </summary>
        [JsonIgnore]
        public string ByOrgPlusDate
        {
            get
            {
                // With no requisites, the result is empty even when a date is set, so the date is
                // never shown alone.
                if (string.IsNullOrEmpty(AppointmentReqvisits))
                    return string.Empty;

                // For example, requisites "Пост. №5" and date 01.03.2020 give "Пост. №5 от
                // 01.03.2020", with the date in current-culture short format.
                return (AppointmentDate.HasValue) ? $"{AppointmentReqvisits} от {AppointmentDate.Value.ToShortDateString()}" : AppointmentReqvisits;
            }
        }
    }
    /// <summary>
    /// Тип основания доверительного управления
    /// </summary>
    public enum FoundationType
    {
        /// <summary>
        /// Zero is None, so an unset or missing JSON value means no foundation and produces empty
        /// display text.
        /// </summary>
        None = 0,
        LawAct,
        Contract,
        Will
    }
}
