/*
 * A lazily created singleton describing the NDS massa import. It pairs its usual parser types with
 * a nested AmountFormat, which writes each parsed double into IMassaNDS.Amount.
 */
using System;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  public class PredefinedNDS : PredefinedMassa
  {
    private static PredefinedNDS instance;
    public new static PredefinedNDS Instance {
      get { return instance ?? (instance = new PredefinedNDS()); }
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
      public AmountFormat() : base('c', "Сумма", "MassaNDS") { }
      protected override void ApplyValue(double value, GALRIRIX.Economic.Import.IEconomicItem em)
      {
        (em as IMassaNDS).Amount = value;
      }
    }
    #endregion
  }
}
