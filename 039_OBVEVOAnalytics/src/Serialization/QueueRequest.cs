/*
 * MimelioResponse extends Message with a status flag and a data block holding paging counters and
 * an untyped item list.
 */
using System.Web;
using Newtonsoft.Json;
using System.Windows.Forms;
using Newtonsoft.Json.Converters;
using System.Collections.Generic;

namespace OBVEVO.Analytics.Serialization
{
    public class MimelioResponseData
    {
        public int limit;
        public int offset;
        public int total;
        public IList<object> items;
    }

    public class MimelioResponse : Message
    {
        public bool status;
        public MimelioResponseData data;
    }
}
