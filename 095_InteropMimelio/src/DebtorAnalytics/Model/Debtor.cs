/*
 * Debtor identifiers and name as a data contract; the DataMember names set the serialized keys,
 * which differ from the property names.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
  [DataContract]
  public class Debtor
  {
    [DataMember(Name = "инн")]
    public string Inn { get; set; }

    [DataMember(Name = "огрн")]
    public string Ogrn { get; set; }

    [DataMember(Name = "снилс")]
    public string Snils { get; set; }

    [DataMember(Name = "наименование")]
    public string FullName { get; set; }
  }
}
