/*
 * Writes the cell as a last name, with the target chosen by the shared
 * ParsersForColumnForm.IsNaturalPerson flag. For natural persons it sets the person's own name;
 * otherwise it sets the Chief's name of an IAdditionalDataLegalPerson.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Фамилия"</summary>
  public class LastNameFormat : ICellParser
  {
    public static ICellParser Instance = new LastNameFormat();
    public const string _name = "Фамилия";

    public char Id
    {
      get { return 'l'; }
    }

    public string Name
    {
      get { return _name; }
      set { }
    }

    public string Type
    {
      // Type follows the same flag, so the reported subject kind switches with it.
      get { return ParsersForColumnForm.IsNaturalPerson ? "NaturalPerson" : "LegalPerson"; }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if (txt != "")
      {
        // If the flag does not match the item's actual kind, the casts below throw
        // InvalidCastException.
        if (ParsersForColumnForm.IsNaturalPerson)
        {
          ((INaturalPersonName)(INaturalPerson)em).LastName = txt;
        }
        else
        {
          ((IAdditionalDataLegalPerson)em).Chief.LastName = txt;
        }
      }
    }

  }
}
