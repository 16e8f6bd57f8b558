using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер поля "Регион" </summary>
  public class ProvinceParser : ICellParser
  {
    /// <summary>
    /// Shared instance; AddressFullParser builds its own ProvinceParser instead.
    /// </summary>
    public static ICellParser Instance = new ProvinceParser();
    public const string _name = "Распознать: Регион";

    public char Id
    {
      get { return 'P'; }
    }

    public string Name
    {
      get { return _name; }
      set { }
    }

    public string Type
    {
      get
      {
        return "Subject";
      }
    }

    /// <summary>
    /// Finds a region in free text with AddressParser.Province, removes any zip code inside that
    /// match, and stores the trimmed rest as Province on the item's addresses.
    /// </summary>
    public void ParseToItem(string txt, IEconomicItem em)
    {
      IFullAddressed ia = (IFullAddressed)em;
      Match match = null;
      try
      {
        match = AddressParser.Province(txt);
        // The zip search runs on the region match because the region's name class admits digits.
        // Example: "644000 Омская обл." matches whole, the zip "644000" is removed, and the trim
        // leaves "Омская обл.".
        Match mz = AddressParser.ZipCode(match.Value);
        // A failed match has an empty Value, so the zip search above is harmless in that case.
        if (match.Success)
        {
          string s = mz.Success
                       ? match.Value.Replace(mz.Value, "").Trim(',', ' ')
                       : match.Value.Trim(',', ' ');
          if (s != "")
          {
            IList ss = ParsersForColumnForm.GetAddress(ia);
            foreach (IAddress a in ss )
            {
              a.Province = s;
            }
          }
        }
      }
      catch (System.ArgumentException)
      {
        // An ArgumentException from Regex, including one from null text, shows a message box and
        // leaves Province as it was.
        MessageBox.Show("Ошибка синтаксиса в регекспе!");
      }
    }
  }
}
