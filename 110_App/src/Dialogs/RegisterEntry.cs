/*
 * Represents one entry of a register list sent as JSON. It is identified by Id and linked to other
 * records through the ManprocId and ItemId Guids. Its date passes through DateConverter, while the
 * names and the appointment are plain strings. Instances fill ProcedureRegisters.AllRegisters and
 * CurrentRegisters.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace Dialogs
{
    public class RegisterEntry
    {
        /// <summary>
        /// id
        /// </summary>
        private Guid iD;
        [JsonProperty("id")]
        public Guid Id
        {
            get { return this.iD; }
            set { this.iD = value; }
        }

        /// <summary>
        /// date
        /// </summary>
        private DateTime date;
        /// <summary>
        /// A non-nullable DateTime through DateConverter, so an absent key leaves
        /// DateTime.MinValue.
        /// </summary>
        [JsonProperty("date")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime Date
        {
            get { return this.date; }
            set { this.date = value; }
        }

        /// <summary>
        /// procedureName
        /// </summary>
        private string procedureName;
        [JsonProperty("procedureName")]
        public string ProcedureName
        {
            get { return this.procedureName; }
            set { this.procedureName = value; }
        }

        /// <summary>
        /// debtorName
        /// </summary>
        private string debtorName;
        [JsonProperty("debtorName")]
        public string DebtorName
        {
            get { return this.debtorName; }
            set { this.debtorName = value; }
        }

        /// <summary>
        /// appointment
        /// </summary>
        private string appointment;
        [JsonProperty("appointment")]
        public string Appointment
        {
            get { return this.appointment; }
            set { this.appointment = value; }
        }

        /// <summary>
        /// manprocId
        /// </summary>
        private Guid manprocId;
        /// <summary>
        /// Uses the same "manprocId" key as PublicationRecord.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManprocId
        {
            get { return this.manprocId; }
            set { this.manprocId = value; }
        }

        /// <summary>
        /// itemId
        /// </summary>
        private Guid itemId;
        /// <summary>
        /// Typed as a Guid, unlike the string itemId that ProcedureRepository.LoadByIdAndName
        /// takes, so a non-Guid value here fails deserialization.
        /// </summary>
        [JsonProperty("itemId")]
        public Guid ItemId
        {
            get { return this.itemId; }
            set { this.itemId = value; }
        }
    }
}
