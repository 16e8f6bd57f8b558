using System.Collections.Generic;

namespace gartaro.datamart
{
    /// <summary>
    /// A market professional who can be granted access to an exposed item.
    /// </summary>
    public class ExposureRecipientPro
    {
        public string id; // код проф. участника
        public string name; //название
        public string url;
        public string descr; //описание

        /// <summary>
        /// Shallow copy. All fields are strings, so the clone shares no mutable state with the
        /// source.
        /// </summary>
        public ExposureRecipientPro Clone()
        {
            return new ExposureRecipientPro()
            {
                id = id,
                name = name,
                url = url,
                descr = descr
            };
        }
    }

    /// <summary>
    /// Settings passed to the web page. Recipients starts as an empty list, not null.
    /// </summary>
    public class Exposure_settings : StaticHtmlSettings
    {
        public bool for_start;

        public List<ExposureRecipientPro> recipients =
            new List<ExposureRecipientPro>();
    }
}
