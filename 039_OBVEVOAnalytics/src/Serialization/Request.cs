/*
 * Flat record of string fields for one request; StatusRequests holds lists of these.
 */
namespace OBVEVO.Analytics.Serialization
{
    public class Request
    {
        public string code;
        public string type;
        public string inn;
        public string ogrn;
        public string status;
        public string date_start;
        public string access;
        public string name;
    }
}
