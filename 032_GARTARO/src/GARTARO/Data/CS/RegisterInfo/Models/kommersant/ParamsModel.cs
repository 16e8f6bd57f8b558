/*
 * Builds the search request body: a free-text query plus a nested filter object serialized under
 * "filters". All properties are plain field-backed values with no checks, and the JSON keys come
 * from the attributes rather than the property names. The filter dates pass through DateConverter.
 * The sort modes use SortMode's own serialization.
 */
using Newtonsoft.Json;

namespace GARTARO.Data.CS.RegisterInfo.Models.kommersant
{
    public class ParamsModel
    {
        private FilterParamsModel _filter;
        private string _query;

        /// <summary>
        /// With Newtonsoft's default settings, an unset filter object is written as a null value
        /// under "filters" rather than omitted.
        /// </summary>
        [JsonProperty("filters")]
        public FilterParamsModel FiltersParams
        {
            get => _filter;
            set => _filter = value;
        }

        [JsonProperty("query")]
        public string SearchQuery
        {
            get => _query;
            set => _query = value;
        }
    }

    public class FilterParamsModel
    {
        private string _gazete;
        private System.DateTime _publicationDate;
        private System.DateTime _procedureDate;
        private bool _isShowSpecified;
        private SortMode _publicationDateSortMode;
        private SortMode _procedureDateSortMode;

        [JsonProperty("gazete")]
        public string Gazete
        {
            get => _gazete;
            set => _gazete = value;
        }

        /// <summary>
        /// Both filter dates are non-nullable, so a filter that was never set is still sent, as
        /// DateTime.MinValue passed through DateConverter.
        /// </summary>
        [JsonProperty("publicationDate"), JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        public System.DateTime PublicationDate
        {
            get => _publicationDate;
            set => _publicationDate = value;
        }

        [JsonProperty("procedureDate"), JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        public System.DateTime ProcedureDate
        {
            get => _procedureDate;
            set => _procedureDate = value;
        }

        [JsonProperty("isShowSpecified")]
        public bool IsShowSpecified
        {
            get => _isShowSpecified;
            set => _isShowSpecified = value;
        }

        /// <summary>
        /// The keys publicationSortMode and procedureSortMode differ from the property names, so
        /// raw JSON must use the key strings.
        /// </summary>
        [JsonProperty("publicationSortMode")]
        public SortMode PublicationDateSortition
        {
            get => _publicationDateSortMode;
            set => _publicationDateSortMode = value;
        }

        [JsonProperty("procedureSortMode")]
        public SortMode ProcedureDateSortition
        {
            get => _procedureDateSortMode;
            set => _procedureDateSortMode = value;
        }
    }
}
