/*
 * Maps one register row to and from JSON through attribute-named keys, using plain field-backed
 * properties with no validation. Absent keys leave the defaults: Guid.Empty for the ids,
 * DateTime.MinValue for Date and null for the strings.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace GARTARO.Data.CS.RegisterInfo.Models
{
    public class MassiveRegisterModel
    {
        private Guid _id;
        private DateTime _date;
        private string _procedureName;
        private string _debtorName;
        private string _appointment;

        [JsonProperty("id")]
        public Guid Id
        {
            get => _id;
            set => _id = value;
        }

        /// <summary>
        /// Attribute order has no effect. Date goes through DateConverter, and because it is
        /// non-nullable, a payload without "date" leaves 0001-01-01.
        /// </summary>
        [JsonConverter(typeof(DateConverter)), JsonProperty("date")]
        public DateTime Date
        {
            get => _date;
            set => _date = value;
        }

        [JsonProperty("procedureName")]
        public string ProcedureName

        {
            get => _procedureName;
            set => _procedureName = value;
        }

        [JsonProperty("debtorName")]
        public string DebtorName
        {
            get => _debtorName;
            set => _debtorName = value;
        }

        [JsonProperty("appointment")]
        public string Appointment
        {
            get => _appointment;
            set => _appointment = value;
        }

        private Guid _manProcId;
        private Guid _itemId;
        /// <summary>
        /// Uses the key "manprocId", the same key MassMediaPublicationModel uses for its ManProcId,
        /// so both types read the same field from a payload.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManProcID
        {
            get => _manProcId;
            set => _manProcId = value;
        }

        [JsonProperty("itemId")]
        public Guid ItemId
        {
            get => _itemId;
            set => _itemId = value;
        }
    }
}
