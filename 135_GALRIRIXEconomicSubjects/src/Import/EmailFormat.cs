/*
 * Stores a non-empty cell as the subject's Email. The item must implement ISubject, because the
 * "as" cast gives null otherwise and the assignment then throws NullReferenceException.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Электронный адрес"</summary>
  public class EmailFormat : ICellParser
  {
    public static ICellParser Instance = new EmailFormat();

    public char Id
    {
      get
      {
        return 'e';
      }
    }

    public string Name
    {
      get
      {
        return "Электронный адрес";
      }
      set
      {
      }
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
      if (txt != "") (em as ISubject).Email = txt;
    }
  }
}
