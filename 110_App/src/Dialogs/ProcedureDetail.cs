/*
 * Holds the details of one procedure as a JSON data object. Each private field is exposed through
 * a property whose JsonProperty attribute fixes the camel-case key that Newtonsoft.Json reads and
 * writes. The three date properties go through DateConverter, so their text form is set by that
 * converter rather than by the serializer default. No setter checks or changes its value.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace Dialogs
{
    public class ProcedureDetail
    {
        /// <summary>
        /// id
        /// </summary>
        private Guid iD;
        /// <summary>
        /// A Guid rather than a Guid?: when the JSON has no "id" key, the field keeps Guid.Empty,
        /// so a missing id and an empty id look the same.
        /// </summary>
        [JsonProperty("id")]
        public Guid Id
        {
            get { return this.iD; }
            set { this.iD = value; }
        }

        /// <summary>
        /// managerId
        /// </summary>
        private Guid managerId;
        /// <summary>
        /// Like Id, an absent "managerId" key leaves Guid.Empty.
        /// </summary>
        [JsonProperty("managerId")]
        public Guid ManagerId
        {
            get { return this.managerId; }
            set { this.managerId = value; }
        }

        /// <summary>
        /// managerName
        /// </summary>
        private string managerName;
        [JsonProperty("managerName")]
        public string ManagerName
        {
            get { return this.managerName; }
            set { this.managerName = value; }
        }

        /// <summary>
        /// inn
        /// </summary>
        private string inn;
        /// <summary>
        /// Kept as text, so any leading zeros in the value survive a round trip.
        /// </summary>
        [JsonProperty("inn")]
        public string Inn
        {
            get { return this.inn; }
            set { this.inn = value; }
        }

        /// <summary>
        /// procedureFullname
        /// </summary>
        private string procedureFullname;
        [JsonProperty("procedureFullname")]
        public string ProcedureFullname
        {
            get { return this.procedureFullname; }
            set { this.procedureFullname = value; }
        }

        /// <summary>
        /// procedureShortname
        /// </summary>
        private string procedureShortname;
        [JsonProperty("procedureShortname")]
        public string ProcedureShortname
        {
            get { return this.procedureShortname; }
            set { this.procedureShortname = value; }
        }

        /// <summary>
        /// procedureDate
        /// </summary>
        private DateTime procedureDate;
        /// <summary>
        /// DateConverter does both the reading and the writing. If the key is absent, the converter
        /// is not reached and the non-nullable field keeps DateTime.MinValue.
        /// </summary>
        [JsonProperty("procedureDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime ProcedureDate
        {
            get { return this.procedureDate; }
            set { this.procedureDate = value; }
        }

        /// <summary>
        /// procedureFinish
        /// </summary>
        private DateTime procedureFinish;
        /// <summary>
        /// The same converter and the same DateTime.MinValue default as ProcedureDate apply.
        /// </summary>
        [JsonProperty("procedureFinish")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime ProcedureFinish
        {
            get { return this.procedureFinish; }
            set { this.procedureFinish = value; }
        }

        /// <summary>
        /// publicationDate
        /// </summary>
        private DateTime publicationDate;
        /// <summary>
        /// Also a non-nullable DateTime through DateConverter, so an absent key gives
        /// DateTime.MinValue.
        /// </summary>
        [JsonProperty("publicationDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PublicationDate
        {
            get { return this.publicationDate; }
            set { this.publicationDate = value; }
        }

        /// <summary>
        /// publicationNumber
        /// </summary>
        private string publicationNumber;
        /// <summary>
        /// A string, not a number, so the value is carried exactly as it appears in the payload.
        /// </summary>
        [JsonProperty("publicationNumber")]
        public string PublicationNumber
        {
            get { return this.publicationNumber; }
            set { this.publicationNumber = value; }
        }

        /// <summary>
        /// publicationNewspaper
        /// </summary>
        private string publicationNewspaper;
        [JsonProperty("publicationNewspaper")]
        public string PublicationNewspaper
        {
            get { return this.publicationNewspaper; }
            set { this.publicationNewspaper = value; }
        }
    }
}
