/*
 * Pairs a free-text query with a SearchFilters object as one JSON request. A request without
 * "filters" leaves Filters null.
 */
using Newtonsoft.Json;

namespace Dialogs
{
    public class SearchRequest
    {
        /// <summary>
        /// filters
        /// </summary>
        private SearchFilters filters;
        [JsonProperty("filters")]
        public SearchFilters Filters
        {
            get { return this.filters; }
            set { this.filters = value; }
        }

        /// <summary>
        /// query
        /// </summary>
        private string query;
        [JsonProperty("query")]
        public string Query
        {
            get { return this.query; }
            set { this.query = value; }
        }
    }
}
