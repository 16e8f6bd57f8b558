/*
 * Per-debt analytics result as a data contract: short description, report address and estimated
 * price as strings, plus an integer revision.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
  [DataContract]
  public class DebtAnalyticData
  {
    [DataMember(Name = "краткоеОписание")]
    public string ShortDescription { get; set; }

    [DataMember(Name = "ссылкаНаСправку")]
    public string MimelioUrl { get; set; }

    [DataMember(Name = "оценочнаяСтоимостьЗадолженности")]
    public string MimelioPrice { get; set; }

    /// <summary>
    /// The only member here with a Latin serialized name.
    /// </summary>
    [DataMember(Name = "revision")]
    public int Revision { get; set; }
  }
}
