using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;

namespace valvinia.evrono.Classes.Services
{
    public static partial class SignRequestAjax
    {
        /// <summary>
        /// Rules of jqGrid's "filters" parameter ({"groupOp":"AND","rules":[{"field","op","data"}]});
        /// none when the grid sends no filter.
        /// </summary>
        private static IEnumerable<JToken> GetFilterRules(NameValueCollection queryParams)
        {
            var filters = queryParams["filters"];
            if (string.IsNullOrWhiteSpace(filters))
                return Enumerable.Empty<JToken>();
            return (JObject.Parse(filters)["rules"] as JArray) ?? Enumerable.Empty<JToken>();
        }
    }
}
