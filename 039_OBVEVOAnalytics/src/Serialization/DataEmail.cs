/*
 * Single-field container carrying just one email string.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using Newtonsoft.Json.Converters;


namespace OBVEVO.Analytics.Serialization
{
    public class DataEmail
    {
        public string email;
    }
}
