/*
 * Writes the cell text verbatim into City on every address that ParsersForColumnForm.GetAddress
 * returns for the item, skipping empty strings.
 */
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Населенный пункт"</summary>
  public class CityFormat : ICellParser
  {
    public static ICellParser Instance = new CityFormat();
    public const string _name = "Населенный пункт";

    public char Id
    {
      get { return 'c'; }
    }

    public string Name
    {
      get { return _name; }
      set { }
    }

    public string Type
    {
      get { return "Subject"; }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      // The cast comes first, so an item lacking IFullAddressed throws InvalidCastException even
      // when the cell is empty.
      IFullAddressed ia = (IFullAddressed)em;
      if (txt != "")
      {
        IList ss = ParsersForColumnForm.GetAddress(ia);
        foreach (IAddress a in ss)
        {
          a.City = txt;
        }
      }
    }

  }
}
