/*
 * Request body pairing one debtor with its debts keyed by Guid, serialized under the Cyrillic
 * names in the DataMember attributes.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
  [DataContract]
  public class DebitorAnalyticsRequest
  {
    /// <summary>
    /// Starts with empty strings and an empty dictionary, so a fresh request has no null fields to
    /// serialize.
    /// </summary>
    public DebitorAnalyticsRequest()
    {
      this.Debtor = new Debtor()
      {
        Inn = string.Empty,
        Ogrn = string.Empty,
        FullName = string.Empty,
        Snils = string.Empty
      };
      this.DebtList = (IDictionary<System.Guid, DebtData>) new Dictionary<System.Guid, DebtData>();
    }

    [DataMember(Name = "долгодержатель")]
    public Debtor Debtor { get; set; }

    [DataMember(Name = "задолженности")]
    public IDictionary<System.Guid, DebtData> DebtList { get; set; }
  }
}
