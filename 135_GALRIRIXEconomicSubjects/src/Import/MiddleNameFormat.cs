/*
 * Writes the cell as a middle name. The shared ParsersForColumnForm.IsNaturalPerson flag decides
 * whether it goes to the natural person's own name or to the Chief of an
 * IAdditionalDataLegalPerson.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Отчество"</summary>
  public class MiddleNameFormat : ICellParser
  {
    public static ICellParser Instance = new MiddleNameFormat();
    public const string _name = "Отчество";

    public char Id
    {
      get { return 'm'; }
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
        // Type is read from the same flag, so it can change between calls.
        return ParsersForColumnForm.IsNaturalPerson ? "NaturalPerson" : "LegalPerson";
      }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      if (txt != "")
      {
        // The flag has to agree with the item's real kind; otherwise the casts below throw
        // InvalidCastException.
        if (ParsersForColumnForm.IsNaturalPerson)
        {
          ((INaturalPersonName)(INaturalPerson)em).MiddleName = txt;
        }
        else
        {
          ((IAdditionalDataLegalPerson)em).Chief.MiddleName = txt;
        }
      }
    }
  }
}
