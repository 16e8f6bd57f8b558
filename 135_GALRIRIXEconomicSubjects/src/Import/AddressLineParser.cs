/*
 * Finds the in-settlement part of an address (street, house, office) in free text with
 * AddressParser.AddressLine. It writes the matched span, with commas and spaces trimmed from its
 * ends, into AddressLine on the item's addresses from GetAddress.
 */
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary> Парсер поля "Адрес в н.п." </summary>
  public class AddressLineParser : ICellParser
  {
    public static ICellParser Instance = new AddressLineParser();
    public const string _name = "Распознать: Адрес в населённом пункте";

    public char Id
    {
      get { return 'A'; }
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
        match = AddressParser.AddressLine(txt); 
        // Nothing is written when no street keyword is found or when trimming leaves an empty
        // string.
        if (match.Success)
        {
          string s = match.Value.Trim(',', ' ');
          if (s != "")
          {
            IList ss = ParsersForColumnForm.GetAddress(ia);
            foreach (IAddress a in ss )
            {
              a.AddressLine = s;
            }
          }
        }
      }
      catch (System.ArgumentException)
      {
        // Regex throws ArgumentException for a bad pattern, and ArgumentNullException, a subclass,
        // for null text. Both end here with a message box, and the address keeps its previous
        // line.
        MessageBox.Show("Ошибка синтаксиса в регекспе!");
      }
    }

  }
}
