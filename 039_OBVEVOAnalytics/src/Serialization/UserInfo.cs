/*
 * Plain holder for a user's name, email and phone, plus a single-precision balance.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using Newtonsoft.Json.Converters;

namespace OBVEVO.Analytics.Serialization
{
    public class UserInfo
    {
        public string name;
        public string email;
        public string phone;
        public float balance;
    }
}
