/*
 * Base class for column parsers that act on legal persons alone. ParseToItem checks the item's
 * reported type and forwards matching items to the subclass's ParseToLegalPerson, so subclasses
 * handle only ILegalPerson values.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
  /// <summary>Абстрактный класс парсеров, обработка которых, производится только типизированных объектов юридических лиц</summary>
  public abstract class CellParserToLegalPerson : ICellParser
  {
    public abstract char Id { get; }

    public abstract string Name { get; set; }

    public string Type
    {
      get { return "LegalPerson"; }
    }

    public string Info
    {
      get
      {
        return Name;
      }
    }

    public void ParseToItem(string txt, IEconomicItem em)
    {
      // The check uses em.Type, not the object itself. An item whose Type is not assignable to
      // ILegalPerson is ignored without error.
      if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
      {
        ILegalPerson lp = (ILegalPerson)em;
        ParseToLegalPerson(txt, lp);
      }
    }

    public abstract void ParseToLegalPerson(string txt, ILegalPerson lp);
  }
}
