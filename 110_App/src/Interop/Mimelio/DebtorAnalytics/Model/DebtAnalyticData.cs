using System.CodeDom;
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
    /// <summary>
    /// Valuation result. MimelioPrice is a string, so no numeric parsing happens here. Revision is
    /// 0 when the service omits it.
    /// </summary>
    [DataContract]
    public class DebtAnalyticData
    {
        [DataMember(Name = "краткоеОписание")]
        public string ShortDescription { get; set; }

        [DataMember(Name = "ссылкаНаСправку")]
        public string MimelioUrl { get; set; }

        [DataMember(Name = "оценочнаяСтоимостьЗадолженности")]
        public string MimelioPrice { get; set; }

        [DataMember(Name = "revision")]
        public int Revision { get; set; }
    }
}
