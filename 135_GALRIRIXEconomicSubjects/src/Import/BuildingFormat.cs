/*
 * Copies a non-empty cell into Building on each address from ParsersForColumnForm.GetAddress that
 * carries extra fields.
 */
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Корпус"</summary>
  public class BuildingFormat : ICellParser
  {
    public static ICellParser Instance = new BuildingFormat();
    public const string _name = "Корпус";

    public char Id
    {
      get { return 'b'; }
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
      IFullAddressed ia = (IFullAddressed)em;
      // Only the empty string is skipped; the cast above throws for items without IFullAddressed,
      // even on empty cells.
      if (txt != "")
      {
        IList ss = ParsersForColumnForm.GetAddress(ia);
        foreach (IAddress a in ss)
        {
          // Addresses that are not AddressWithExtraFields have no Building field and are passed
          // over without error.
          AddressWithExtraFields awef = a as AddressWithExtraFields;
          if (awef != null) awef.Building = txt;
        }
      }
    }

  }
}
