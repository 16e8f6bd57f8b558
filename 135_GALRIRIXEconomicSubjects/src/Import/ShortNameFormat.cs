/*
 * Sets a legal person's ShortName from a non-empty cell. Items that are not legal persons are
 * discarded by the base class before ParseToLegalPerson runs.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Парсер поля "Сокр Наименование"</summary>
  public class ShortNameFormat : CellParserToLegalPerson
  {
    public static ICellParser Instance = new ShortNameFormat();

    public override char Id
    {
      get { return 's'; }
    }

    public override string Name
    {
      get { return "Сокр. наименование"; }
      set { }
    }

    public override void ParseToLegalPerson(string txt, ILegalPerson lp)
    {
      if (txt != "") ((ILegalPersonName)lp).ShortName = txt;
    }
  }
}
