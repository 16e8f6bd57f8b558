/*
 * A lazily created singleton describing the debtor-debt massa import. It lists its usual parser
 * types and nests six parsers, each built from a one-char id, a caption and a group name. Each
 * parser's ApplyValue casts the item to IMassaDeptorsDebt and sets one field: text for debtor,
 * address and INN, doubles for amount and assessed value, and a DateTime for the date.
 */
using System;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  public class PredefinedDeptorsDebt : PredefinedMassa
  {
    private static PredefinedDeptorsDebt instance;
    /// <summary>
    /// The static new hides the base Instance, so PredefinedMassa.Instance does not return this
    /// object.
    /// </summary>
    public static new PredefinedDeptorsDebt Instance {
      get { return instance ?? (instance = new PredefinedDeptorsDebt()); }
    }

    protected override Type[] TypesUsualParsers {
      get {
        // A new array is built on every read, so a caller changing it can't affect later reads.
        return new Type[] { typeof(NumberFormat), typeof(DebitorFormat), typeof(DebitorAddressFormat), typeof(INNFormat), typeof(AmountFormat), typeof(DateFormat), typeof(AssessedValueFormat), typeof(NoteFormat) };
      }
    }

    #region DebitorFormat
    /// <summary>
    /// ColumnFormat resolves parsers by their id char, and within this set the ids are all
    /// distinct: l, x, v, c, b and m.
    /// </summary>
    public class DebitorFormat : GALRIRIX.Economic.Import.TextParser
    {
      public DebitorFormat() : base('l', "Дебитор", "MassaDeptorsDebt") { }
      protected override void ApplyValue(string txt, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).Debitor = txt;
      }
    }
    #endregion

    #region DebitorAddressFormat
    public class DebitorAddressFormat : GALRIRIX.Economic.Import.TextParser
    {
      public DebitorAddressFormat() : base('x', "Адрес дебитора", "MassaDeptorsDebt") { }
      protected override void ApplyValue(string txt, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).DebitorAddress = txt;
      }
    }
    #endregion

    #region INNFormat
    public class INNFormat : GALRIRIX.Economic.Import.TextParser
    {
      public INNFormat() : base('v', "ИНН", "MassaDeptorsDebt") { }
      protected override void ApplyValue(string txt, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).INN = txt;
      }
    }
    #endregion

    #region AmountFormat
    /// <summary>
    /// Its id 'c' matches the cash and NDS amount parsers, but this class writes to
    /// IMassaDeptorsDebt instead.
    /// </summary>
    public class AmountFormat : GALRIRIX.Economic.Import.DoubleParser
    {
      public AmountFormat() : base('c', "Сумма", "MassaDeptorsDebt") { }
      protected override void ApplyValue(double value, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).Amount = value;
      }
    }
    #endregion

    #region DateFormat
    /// <summary>
    /// The base DateParser supplies the parsed DateTime, which is stored unchanged as the debt's
    /// Date.
    /// </summary>
    public class DateFormat : GALRIRIX.Economic.Import.DateParser
    {
      public DateFormat() : base('b', "Дата возникновения", "MassaDeptorsDebt") { }
      protected override void ApplyValue(DateTime value, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).Date = value;
      }
    }
    #endregion

    #region AssessedValueFormat
    /// <summary>
    /// Uses the same double parsing as AmountFormat but fills AssessedValue, and takes id 'm'.
    /// </summary>
    public class AssessedValueFormat : GALRIRIX.Economic.Import.DoubleParser
    {
      public AssessedValueFormat() : base('m', "Рыночная стоимость", "MassaDeptorsDebt") { }
      protected override void ApplyValue(double value, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaDeptorsDebt).AssessedValue = value;
      }
    }
    #endregion
  }
}
