/*
 * Plain data holder pairing a token string with an email address.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using Newtonsoft.Json.Converters;

namespace OBVEVO.Analytics.Serialization
{
    public class AuthInfo
    {
        public string token;
        public string email;
    }
}
