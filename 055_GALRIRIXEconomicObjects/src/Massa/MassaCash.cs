/*
 * Holds a cash record: an amount, a quantity unit, a cash type code and an untyped bank reference,
 * on top of the inherited Number and Name. CopyTo writes these values plus Note into another
 * IMassaCash, which is how the importer fills a newly added record.
 */
using System;

namespace GALRIRIX.Economic.Objects.Massa
{
  public class MassaCash : Massa,
    IMassaCash
  {
    double amount;
    string quantity_unit;
    int type_cash;
    object bank;
    public override Type Type
    {
      get { return typeof(MassaCash); }
    }
    #region property
    public double Amount
    {
      get { return amount; }
      set { amount = value; }
    }
    public string QuantityUnit
    {
      get { return quantity_unit; }
      set { quantity_unit = value; }
    }
    public int TypeCash
    {
      get { return type_cash; }
      set { type_cash = value; }
    }
    public object Bank
    {
      get { return bank; }
      set { bank = value; }
    }
    #endregion
    public MassaCash()
        : base()
    {

    }


    /// <summary>
    /// Values are assigned one at a time with no checks. Bank is an object, so the target ends up
    /// holding the same instance as the source rather than a clone.
    /// </summary>
    public void CopyTo(IMassaCash massa)
    {
      massa.Number = Number;
      massa.Name = Name;
      massa.Amount = Amount;
      massa.QuantityUnit = QuantityUnit;
      massa.TypeCash = TypeCash;
      massa.Bank = Bank;
      massa.Note = Note;
    }
  }
}
