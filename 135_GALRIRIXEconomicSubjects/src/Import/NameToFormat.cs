/*
 * Stores a non-empty cell as NameTo on a legal person. Items of other kinds are filtered out by
 * the base class and never reach ParseToLegalPerson.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Кому (адресат юр. лица)"</summary>
  public class NameToFormat : CellParserToLegalPerson
  {
    public static ICellParser Instance = new NameToFormat();

    public override char Id
    {
      get { return 'N'; }
    }

    public override string Name
    {
      get { return "Кому (адресат юр. лица)"; }
      set { }
    }

    public override void ParseToLegalPerson(string txt, ILegalPerson lp)
    {
      if (txt != "") ((ILegalPersonName)lp).NameTo = txt;
    }
  }
}
