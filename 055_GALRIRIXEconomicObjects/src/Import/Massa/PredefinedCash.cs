/*
 * A lazily created singleton describing the cash massa import. It pairs its usual parser types
 * with a nested AmountFormat, which writes each parsed double into IMassaCash.Amount.
 */
using System;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  public class PredefinedCash : PredefinedMassa
  {
    private static PredefinedCash instance;
    public new static PredefinedCash Instance {
      get { return instance ?? (instance = new PredefinedCash()); }
    }

    /// <summary>
    /// A new array is built on every read, so a caller changing it can't affect later reads.
    /// </summary>
    protected override Type[] TypesUsualParsers {
      get {
        return new Type[] { typeof(NumberFormat), typeof(NameFormat), typeof(AmountFormat), typeof(NoteFormat) };
      }
    }

    #region AmountFormat
    public class AmountFormat : GALRIRIX.Economic.Import.DoubleParser
    {
      public AmountFormat() : base('c', "Сумма", "MassaCash") { }
      protected override void ApplyValue(double value, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaCash).Amount = value;
      }
    }
    #endregion
  }
}
