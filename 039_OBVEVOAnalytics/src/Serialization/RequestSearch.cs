/*
 * RequestSearch pairs a status string with a list of ResultRequestSearch rows, each of which can
 * render itself as JSON.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.Serialization
{
    public class RequestSearch
    {
        public string status;
        public IList<ResultRequestSearch> result;
    }

    public class ResultRequestSearch
    {
        public string ogrn;
        public string inn;
        public string title;
        public string fio;
        public string address;

        /// <summary>
        /// ScriptIgnore keeps this property out of its own output, so serializing does not call
        /// Json again and recurse.
        /// </summary>
        [ScriptIgnore]
        public string Json
        {
            get
            {
                JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();                
                return javaScriptSerializer.Serialize(this);
            }
        }
    }
}
