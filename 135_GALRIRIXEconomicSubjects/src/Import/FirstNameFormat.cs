/*
 * Writes a first name from the cell, with the target chosen by the shared
 * ParsersForColumnForm.IsNaturalPerson flag. For natural persons it sets the person's own name;
 * otherwise it sets the Chief's name of an IAdditionalDataLegalPerson.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Имя"</summary>
  public class FirstNameFormat : ICellParser
  {
    public static ICellParser Instance = new FirstNameFormat();
    public const string _name = "Имя";

    public char Id
    {
      get { return 'f'; }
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
        // Type follows the same flag, so the reported subject kind changes with it.
        return ParsersForColumnForm.IsNaturalPerson ? "NaturalPerson" : "LegalPerson";
      }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if (txt != "")
      {
        // The flag must agree with the item passed in, or the casts below throw
        // InvalidCastException.
        if (ParsersForColumnForm.IsNaturalPerson)
        {
          ((INaturalPersonName)(INaturalPerson)em).FirstName = txt;
        }
        else
        {
          ((IAdditionalDataLegalPerson)em).Chief.FirstName = txt;
        }
      }
    }

  }

}
