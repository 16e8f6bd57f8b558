/*
 * Fills an item's address from one free-text cell by running four recognizers in turn: zip code,
 * region, city, then address line. Each recognizer writes into the addresses that
 * ParsersForColumnForm.GetAddress returns. Afterwards, the first of those addresses is checked for
 * completeness.
 */
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Адрес полностью"</summary>
  public class AddressFullParser : ICellParser
  {
    public static ICellParser Instance = new AddressFullParser();
    public const string _name = "Распознать: Адрес полностью";

    public char Id
    {
      get { return 'I'; }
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
      // Empty or null text leaves the item untouched.
      if (string.IsNullOrEmpty(txt)) return;
      ZipCodeParser zp = new ZipCodeParser();
      zp.ParseToItem(txt, em);
      ProvinceParser pp = new ProvinceParser();
      pp.ParseToItem(txt, em);
      CityParser cp = new CityParser();
      cp.ParseToItem(txt, em);
      AddressLineParser alp = new AddressLineParser();
      alp.ParseToItem(txt, em);

      // This cast throws InvalidCastException if the item does not implement IFullAddressed.
      IFullAddressed ia = (IFullAddressed)em;
      IList ss = ParsersForColumnForm.GetAddress(ia);
      if (ss.Count > 0)
      {
        IAddress a = ss[0] as IAddress;
        // If region, city or line is still empty, the partial split is dropped and the whole cell
        // becomes the line. Example: a cell with no settlement prefix leaves City empty, so
        // Province and City are blanked and AddressLine gets the raw text.
        if (string.IsNullOrEmpty(a.Province) || string.IsNullOrEmpty(a.City) || string.IsNullOrEmpty(a.AddressLine))
        {
          a.Province = string.Empty;
          a.City = string.Empty;
          a.AddressLine = txt;
        }
      }
    }
  }
}
