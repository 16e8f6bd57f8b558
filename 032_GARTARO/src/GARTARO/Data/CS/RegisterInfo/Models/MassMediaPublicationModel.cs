/*
 * Maps one publication entry for a debtor's procedure to and from JSON through Newtonsoft
 * attributes, with each property reading and writing its own private field without checks, so null
 * strings and any other values are stored as given. JSON keys come from the attribute strings, not
 * from the property names, so renaming a property leaves the wire format unchanged but editing a
 * key string does not. The three date properties go through DateConverter. The rest use
 * Newtonsoft's default handling.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace GARTARO.Data.CS.RegisterInfo.Models
{
    public class MassMediaPublicationModel
    {
        private Guid _manProcId;
        private string _debtorName;
        private string _procedureName;
        private DateTime _publicationDate;
        private string _publicationNumber;
        private string _newspaperNumber;
        private string _shortName;
        private DateTime? _docDate;
        private DateTime? _resoluteDate;
        private Guid _newspaperId;
        private string _newspaperTitle;
        private bool _sex;
        private string _inn;

        /// <summary>
        /// Bound to the key "manprocId". If the key is absent this stays Guid.Empty, because
        /// Newtonsoft only calls setters for keys it finds.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManProcId
        {
            get => _manProcId;
            set => _manProcId = value;
        }

        [JsonProperty("debtorName")]
        public string DebtorName
        {
            get => _debtorName;
            set => _debtorName = value;
        }

        [JsonProperty("procedureName")]
        public string ProcedureName
        {
            get => _procedureName;
            set => _procedureName = value;
        }

        /// <summary>
        /// Non-nullable, so a payload without publicationDate leaves DateTime.MinValue (0001-01-01)
        /// here rather than null, unlike DocDate and ResoluteDate.
        /// </summary>
        [JsonProperty("publicationDate"), JsonConverter(typeof(DateConverter))]
        public DateTime PublicationDate
        {
            get => _publicationDate;
            set => _publicationDate = value;
        }

        [JsonProperty("publicationNumber")]
        public string PublicationNumber
        {
            get => _publicationNumber;
            set => _publicationNumber = value;
        }

        [JsonProperty("newspaperNumber")]
        public string NewspaperNumber
        {
            get => _newspaperNumber;
            set => _newspaperNumber = value;
        }

        [JsonProperty("shortName")]
        public string ShortName
        {
            get => _shortName;
            set => _shortName = value;
        }

        /// <summary>
        /// Nullable, so an absent docDate stays null. A value that is present passes through
        /// DateConverter just as PublicationDate does.
        /// </summary>
        [JsonProperty("docDate"), JsonConverter(typeof(DateConverter))]
        public DateTime? DocDate
        {
            get => _docDate;
            set => _docDate = value;
        }

        [JsonProperty("resoluteDate"), JsonConverter(typeof(DateConverter))]
        public DateTime? ResoluteDate
        {
            get => _resoluteDate;
            set => _resoluteDate = value;
        }

        [JsonProperty("newspaperId")]
        public Guid NewspaperId
        {
            get => _newspaperId;
            set => _newspaperId = value;
        }
        
        [JsonProperty("newspaperTitle")]
        public string NewspaperTitle
        {
            get => _newspaperTitle;
            set => _newspaperTitle = value;
        }

        /// <summary>
        /// A missing sex key leaves false, the bool default, which cannot be told apart from an
        /// explicit false.
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex
        {
            get => _sex;
            set => _sex = value;
        }

        [JsonProperty("inn")]
        public string Inn
        {
            get => _inn;
            set => _inn = value;
        }
    }
}
