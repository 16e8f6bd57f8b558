/*
 * One debt as a data contract: the debitor, then the start amount, remaining amount and creation
 * date, all three kept as strings with no parsing.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.DebtorAnalytics.Model
{
  [DataContract]
  public class DebtData
  {
    [DataMember(Name = "дебитор")]
    public Debitor Debitor { get; set; }

    [DataMember(Name = "начальнаяСуммаЗадолженности")]
    public string StartAmount { get; set; }

    [DataMember(Name = "остатокСуммыЗадолженности")]
    public string RestAmount { get; set; }

    [DataMember(Name = "датаВозникновенияЗадолженности")]
    public string DateOfCreation { get; set; }
  }
}
