/*
 * Copies a cell's text, unchanged, into AddressLine on every address that
 * ParsersForColumnForm.GetAddress returns for the item.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Адрес в населённом пункте"</summary>
  public class AddressLineFormat : ICellParser
  {
    public static AddressLineFormat Instance = new AddressLineFormat();
    public const string _name = "Адрес в населённом пункте";

    public char Id
    {
      get { return 'a'; }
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
      // The cast runs before the empty check, so an item without IFullAddressed throws even for an
      // empty cell.
      IFullAddressed ia = (IFullAddressed)em;
      // Only the empty string is skipped; whitespace-only text overwrites the line.
      if (txt != "")
      {
        IList ss = ParsersForColumnForm.GetAddress(ia);
        foreach (IAddress a in ss )
        {
          a.AddressLine = txt;
        }
      }
    }

  }
}
