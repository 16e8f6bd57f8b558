/*
 * A column parser for the postal-address type. It changes nothing on the item and adds this type's
 * name to ParsersForColumnForm.typeAddress once, skipping it if it is already listed.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  public class AddressPost : ICellParser, ITypeAddress
  {
    public const string nameAddr = "Почтовый адрес";
    public static AddressPost Instance = new AddressPost();
    public string typeAddress { get { return "Почтовый"; } }
    public char Id { get { return 'R'; } }
    public string Name { get { return nameAddr; } set { } }
    public string Type { get { return "Address"; } }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if(!ParsersForColumnForm.typeAddress.Contains(nameAddr)) ParsersForColumnForm.typeAddress.Add(nameAddr);
    }
  }
}
