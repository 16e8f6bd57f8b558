/*
 * Holds the filter settings of a search: a gazette string, two dates through DateConverter, a show
 * flag, and two ViewMode values for ordering publications and procedures. An instance travels as
 * SearchRequest.Filters.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace Dialogs
{
    public class SearchFilters
    {
        /// <summary>
        /// gazete
        /// </summary>
        private string gazete;
        /// <summary>
        /// The JSON key is "gazete" while the property is Gazette; the key string, not the property
        /// name, must match the payload.
        /// </summary>
        [JsonProperty("gazete")]
        public string Gazette
        {
            get { return this.gazete; }
            set { this.gazete = value; }
        }

        /// <summary>
        /// publicationDate
        /// </summary>
        private DateTime publicationDate;
        /// <summary>
        /// A non-nullable date, so a filter sent without this key carries DateTime.MinValue.
        /// </summary>
        [JsonProperty("publicationDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PublicationDate
        {
            get { return this.publicationDate; }
            set { this.publicationDate = value; }
        }

        /// <summary>
        /// procedureDate
        /// </summary>
        private DateTime procedureDate;
        /// <summary>
        /// The same rules as PublicationDate: DateConverter, with DateTime.MinValue when absent.
        /// </summary>
        [JsonProperty("procedureDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime ProcedureDate
        {
            get { return this.procedureDate; }
            set { this.procedureDate = value; }
        }

        /// <summary>
        /// isShowSpecified
        /// </summary>
        private bool isShowSpecified;
        /// <summary>
        /// A non-nullable bool: a missing key gives false, and a JSON null fails.
        /// </summary>
        [JsonProperty("isShowSpecified")]
        public bool IsShowSpecified
        {
            get { return this.isShowSpecified; }
            set { this.isShowSpecified = value; }
        }

        /// <summary>
        /// publicationSortMode
        /// </summary>
        private ViewMode publicationSortMode;
        /// <summary>
        /// Publication and procedure ordering are set independently, each with its own ViewMode.
        /// </summary>
        [JsonProperty("publicationSortMode")]
        public ViewMode PublicationSortMode
        {
            get { return this.publicationSortMode; }
            set { this.publicationSortMode = value; }
        }

        /// <summary>
        /// procedureSortMode
        /// </summary>
        private ViewMode procedureSortMode;
        [JsonProperty("procedureSortMode")]
        public ViewMode ProcedureSortMode
        {
            get { return this.procedureSortMode; }
            set { this.procedureSortMode = value; }
        }
    }
}
