/*
 * Describes one publication as a flat JSON object whose keys are fixed by JsonProperty attributes.
 * PublicationDate is a plain DateTime, while DocDate and ResoluteDate are nullable, so they can
 * hold null where PublicationDate falls back to DateTime.MinValue. All three dates pass through
 * DateConverter. The setters store values as given, with no checks between fields.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace Dialogs
{
    public class PublicationRecord
    {
        /// <summary>
        /// manprocId
        /// </summary>
        private Guid manprocId;
        /// <summary>
        /// An absent key leaves Guid.Empty. RegisterEntry uses the same "manprocId" key.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManprocId
        {
            get { return this.manprocId; }
            set { this.manprocId = value; }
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
        /// publicationDate
        /// </summary>
        private DateTime publicationDate;
        /// <summary>
        /// Unlike DocDate and ResoluteDate, this date is not nullable, so a missing key yields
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
        /// PublicationNumber and NewspaperNumber are separate strings, and both are independent of
        /// NewspaperId.
        /// </summary>
        [JsonProperty("publicationNumber")]
        public string PublicationNumber
        {
            get { return this.publicationNumber; }
            set { this.publicationNumber = value; }
        }

        /// <summary>
        /// newspaperNumber
        /// </summary>
        private string newspaperNumber;
        [JsonProperty("newspaperNumber")]
        public string NewspaperNumber
        {
            get { return this.newspaperNumber; }
            set { this.newspaperNumber = value; }
        }

        /// <summary>
        /// shortName
        /// </summary>
        private string shortName;
        [JsonProperty("shortName")]
        public string ShortName
        {
            get { return this.shortName; }
            set { this.shortName = value; }
        }

        /// <summary>
        /// docDate
        /// </summary>
        private Nullable<DateTime> docDate;
        /// <summary>
        /// The same converter type handles this Nullable&lt;DateTime&gt; and the plain DateTime
        /// properties, so it must cope with both target types.
        /// </summary>
        [JsonProperty("docDate")]
        [JsonConverter(typeof(DateConverter))]
        public Nullable<DateTime> DocDate
        {
            get { return this.docDate; }
            set { this.docDate = value; }
        }

        /// <summary>
        /// resoluteDate
        /// </summary>
        private Nullable<DateTime> resoluteDate;
        /// <summary>
        /// Like DocDate, this date stays null when the payload has no value for it.
        /// </summary>
        [JsonProperty("resoluteDate")]
        [JsonConverter(typeof(DateConverter))]
        public Nullable<DateTime> ResoluteDate
        {
            get { return this.resoluteDate; }
            set { this.resoluteDate = value; }
        }

        /// <summary>
        /// newspaperId
        /// </summary>
        private Guid newspaperId;
        /// <summary>
        /// A Guid key, carried next to the NewspaperTitle text; the two are not checked against
        /// each other.
        /// </summary>
        [JsonProperty("newspaperId")]
        public Guid NewspaperId
        {
            get { return this.newspaperId; }
            set { this.newspaperId = value; }
        }

        /// <summary>
        /// newspaperTitle
        /// </summary>
        private string newspaperTitle;
        [JsonProperty("newspaperTitle")]
        public string NewspaperTitle
        {
            get { return this.newspaperTitle; }
            set { this.newspaperTitle = value; }
        }

        /// <summary>
        /// sex
        /// </summary>
        private bool sex;
        /// <summary>
        /// A non-nullable bool, so a JSON null for "sex" makes deserialization fail.
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex
        {
            get { return this.sex; }
            set { this.sex = value; }
        }

        /// <summary>
        /// inn
        /// </summary>
        private string inn;
        /// <summary>
        /// Kept as text, as in ProcedureDetail.
        /// </summary>
        [JsonProperty("inn")]
        public string Inn
        {
            get { return this.inn; }
            set { this.inn = value; }
        }
    }
}
