/*
 * Finds a settlement in free text with AddressParser.City and cuts out any street part that
 * AddressParser.AddressLine finds inside that match. The remainder is trimmed and stored as City
 * on the item's addresses.
 */
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер поля "Населённый пункт" </summary>
  public class CityParser : ICellParser
  {
    public static ICellParser Instance = new CityParser();
    public const string _name = "Распознать: Нас. пункт";

    public char Id
    {
      get { return 'C'; }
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

    public void ParseToItem(string txt, IEconomicItem em)
    {
      IFullAddressed ia = (IFullAddressed)em;
      Match match = null;
      try
      {
        match = AddressParser.City(txt);
        // The street search runs on the city match because the city pattern can run on into the
        // street. Example: for "г. Омск ул. Ленина" the city match is the whole string,
        // AddressLine finds " ул. Ленина", and the result is "г. Омск".
        Match mz = AddressParser.AddressLine(match.Value);
        // A failed match has an empty Value, so the AddressLine call above still runs harmlessly
        // before this check.
        if (match.Success)
        {
          string s = mz.Success
                       ? match.Value.Replace(mz.Value, "").Trim(',', ' ')
                       : match.Value.Trim(',', ' ');
          if (s != "")
          {
            IList ss = ParsersForColumnForm.GetAddress(ia);
            foreach (IAddress a in ss)
            {
              a.City = s;
            }
          }
        }
      }
      catch (System.ArgumentException)
      {
        // An ArgumentException from Regex, including ArgumentNullException for null text, is
        // reported in a message box, and City is left unchanged.
        MessageBox.Show("Ошибка синтаксиса в регекспе!");
      }
    }
  }
}
