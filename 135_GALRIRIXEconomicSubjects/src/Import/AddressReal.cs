/*
 * A column parser for the actual-address type. Parsing only registers "Фактический адрес" in the
 * shared ParsersForColumnForm.typeAddress list, and the Contains check stops duplicates across
 * rows.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class AddressReal : ICellParser, ITypeAddress
  {
    public const string nameAddr = "Фактический адрес";
    public static AddressReal Instance = new AddressReal();
    public string typeAddress { get { return "Фактический"; } }
    public char Id {get {return 'F';} }
    public string Name {get {return nameAddr;} set {}}
    public string Type { get { return "Address";} }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if(!ParsersForColumnForm.typeAddress.Contains(nameAddr)) ParsersForColumnForm.typeAddress.Add(nameAddr);
    }

  }
}
