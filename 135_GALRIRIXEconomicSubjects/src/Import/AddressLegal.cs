/*
 * A column parser for the legal-address type. Parsing writes nothing to the item and only records
 * this type's display name in the shared ParsersForColumnForm.typeAddress list.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class AddressLegal : ICellParser, ITypeAddress
  {
    public static AddressLegal Instance = new AddressLegal();
    public const string nameAddr = "Юридический адрес";

    public string typeAddress
    {
      get
      {
        return "Юридический";
      }
    }

    public char Id
    {
      get
      {
        return 'L';
      }
    }

    public string Name
    {
      get
      {
        return nameAddr;
      }
      set
      {
      }
    }

    public string Type
    {
      get
      {
        return "Address";
      }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      // The Contains check keeps the name in the list once, however many rows are parsed.
      if(!ParsersForColumnForm.typeAddress.Contains(nameAddr)) ParsersForColumnForm.typeAddress.Add(nameAddr);
    }

  }
}
