using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер поля "Индекс" </summary>
  public class ZipCodeParser : ICellParser
  {
    /// <summary>
    /// Shared instance; AddressFullParser creates its own ZipCodeParser rather than using this one.
    /// </summary>
    public static ICellParser Instance = new ZipCodeParser();
    public const string _name = "Распознать: Индекс";

    public char Id
    {
      get { return 'Z'; }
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

    /// <summary>
    /// Pulls the first run of five or six digits out of free text with AddressParser.ZipCode and
    /// stores it as ZipCode on the item's addresses.
    /// </summary>
    public void ParseToItem(string txt, IEconomicItem em)
    {
      IFullAddressed ia = (IFullAddressed)em;
      Match match = null;
      try
      {
        // Example: "644000, г. Омск" gives "644000". A digits-only match is unchanged by the trim
        // below.
        match = AddressParser.ZipCode(txt);
        if (match.Success)
        {
          string s = match.Value.Trim(',', ' ');
          if (s != "")
          {
            IList ss = ParsersForColumnForm.GetAddress(ia);
            foreach (IAddress a in ss)
            {
              a.ZipCode = s;
            }
          }
        }
      }
      catch (System.ArgumentException)
      {
        // An ArgumentException from Regex, including one raised for null text, shows a message box
        // and leaves ZipCode untouched.
        MessageBox.Show("Ошибка синтаксиса в регекспе!");
      }
    }

  }
}
