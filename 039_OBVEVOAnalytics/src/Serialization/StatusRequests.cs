/*
 * Pairs an id string with a list of Request records.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using System.Collections.Generic;
using Newtonsoft.Json.Converters;


namespace OBVEVO.Analytics.Serialization
{
    public class StatusRequests
    {
        public IList<Request> requests;
        public string id;
    }
}
