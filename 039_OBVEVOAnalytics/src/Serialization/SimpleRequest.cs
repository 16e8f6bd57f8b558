/*
 * Message carries message text and a numeric code; SimpleRequest<T> adds a status flag and a data
 * value typed by T.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using Newtonsoft.Json.Converters;

namespace OBVEVO.Analytics.Serialization
{
    public class DataId
    {
        public string id;
    }

    public class Message
    {
        public string message;
        public int code;
    }

    public class SimpleRequest<T> : Message
    {
        public bool status;
        public T data;
    }
}
