/*
 * Holds a record that carries only an amount besides the inherited Number and Name. CopyTo writes
 * those three values and Note into another IMassaNDS when the importer creates a matching record.
 */
using System;

namespace GALRIRIX.Economic.Objects.Massa
{
  public class MassaNDS : Massa,
    IMassaNDS
  {
    double amount;
    public override Type Type
    {
      get { return typeof(MassaNDS); }
    }
    #region property
    public double Amount
    {
      get { return amount; }
      set { amount = value; }
    }
    #endregion
    public MassaNDS()
        : base()
    {

    }

    public void CopyTo(IMassaNDS massa)
    {
      massa.Number = Number;
      massa.Name = Name;
      massa.Amount = Amount;
      massa.Note = Note;
    }
  }
}
