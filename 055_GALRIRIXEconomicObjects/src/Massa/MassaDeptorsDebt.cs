/*
 * Holds one debtor-debt record: debtor name, address and INN, the amount, an optional date, an
 * assessed value and an exclusion flag. CopyTo writes these along with the inherited Number, Name
 * and Note into another IMassaDeptorsDebt. The importer uses it to fill a record it has just added
 * to the destination home.
 */
using System;

namespace GALRIRIX.Economic.Objects.Massa
{
  public class MassaDeptorsDebt:Massa,
    IMassaDeptorsDebt
  {
    string debitor;
    string debitor_address;
    string inn;
    double amount;
    /// <summary>
    /// Null means no date is recorded, and CopyTo passes the null through unchanged.
    /// </summary>
    DateTime? date;
    double assessed_val;
    bool is_exclude;
    public override Type Type
    {
      get { return typeof(MassaDeptorsDebt); }
    }
    #region property
    public string Debitor
    {
      get { return debitor; }
      set { debitor = value; }
    }
    public string DebitorAddress
    {
      get { return debitor_address; }
      set { debitor_address = value; }
    }
    public string INN
    {
      get { return inn; }
      set { inn = value; }
    }
    public double Amount
    {
      get { return amount; }
      set { amount = value; }
    }
    public DateTime? Date
    {
      get { return date; }
      set { date = value; }
    }
    public double AssessedValue
    {
      get { return assessed_val; }
      set { assessed_val = value; }
    }
    public bool IsExclude
    {
      get { return is_exclude; }
      set { is_exclude = value; }
    }
    #endregion
    public MassaDeptorsDebt()
        : base()
    {

    }

 
    /// <summary>
    /// Every listed value on the target is overwritten, even when the source holds null strings, a
    /// null Date or zero amounts.
    /// </summary>
    public void CopyTo(IMassaDeptorsDebt massa)
    {
      massa.Number = Number;
      massa.Name = Name;
      massa.Debitor = Debitor;
      massa.DebitorAddress = DebitorAddress;
      massa.INN = INN;
      massa.Amount = Amount;
      massa.Date = Date;
      massa.AssessedValue = AssessedValue;
      massa.IsExclude = IsExclude;
      massa.Note = Note;
    }
  }
}
