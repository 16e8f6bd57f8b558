/*
 * Sets a legal person's Name from a non-empty cell. The base class has already dropped items that
 * are not legal persons before ParseToLegalPerson runs.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Наименование"</summary>
  public class NameFormat : CellParserToLegalPerson
  {
    public static ICellParser Instance = new NameFormat();

    public override char Id
    {
      get { return 't'; }
    }

    public override string Name
    {
      get { return "Наименование"; }
      set { }
    }

    public override void ParseToLegalPerson(string txt, ILegalPerson lp)
    {
      if (txt != "") ((ILegalPersonName)lp).Name = txt;
    }
  }
}
