/*
 * Writes the cell text verbatim into Province on every address that
 * ParsersForColumnForm.GetAddress returns for the item, skipping empty strings.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер поля "Регион" </summary>
  public class ProvinceFormat : GALRIRIX.Economic.Import.ICellParser
  {
    public static ProvinceFormat Instance = new ProvinceFormat();
    public const string _name = "Регион";

    public char Id
    {
      get { return 'p'; }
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

    public void ParseToItem(string txt, GALRIRIX.Economic.Import.IEconomicItem em)
    {
      // This cast runs before the empty check, so items without IFullAddressed throw
      // InvalidCastException even for empty cells.
      IFullAddressed ia = (IFullAddressed)em;
      if (txt != "")
      {
        // GetAddress decides which of the item's addresses receive the region.
        IList ss = ParsersForColumnForm.GetAddress(ia);
        foreach (IAddress a in ss )
        {
          a.Province = txt;
        }
      }
    }

  }
}
