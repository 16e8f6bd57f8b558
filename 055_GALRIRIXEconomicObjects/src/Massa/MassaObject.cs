/*
 * Holds one item record: group and subgroup references, an inventory number, the year made, an
 * optional quantity with its unit, and three price figures. It also holds write-off details,
 * status flags, a claim reference and sale details, all kept as plain fields behind get/set pairs.
 * The setters enforce no rules between fields, so a write-off date can be set while IsWriteOff is
 * false, and sale data while ItemSold is false. CopyTo assigns the values it lists, one property
 * at a time, to another IMassaObject after the importer has added an empty record inside a
 * transaction.
 */
using System;

namespace GALRIRIX.Economic.Objects.Massa
{
  public class MassaObject : Massa,
    IMassaObject
  {
    /// <summary>
    /// Group, SubGroup and Claim are untyped object references. CopyTo hands the same instances to
    /// the target, so a change to a shared object shows in both records.
    /// </summary>
    object group;
    object subGroup;
    string inventoryNumber;
    /// <summary>
    /// Null means the year made is unknown, and no range is checked, so any int is accepted.
    /// </summary>
    int? made_year;
    /// <summary>
    /// Quantity is nullable while the price fields below are plain doubles. A missing quantity can
    /// therefore be told apart from zero, but a missing price reads as 0.0.
    /// </summary>
    double? quantity;
    string quantity_unit;
    /// <summary>
    /// The property names differ from these field names: PricePermanent stores
    /// priceBalance_permanent and PriceEstimation stores priceBalance_estimation. Keep this in mind
    /// when searching for usages.
    /// </summary>
    double priceBalance;
    double priceBalance_permanent;
    double priceBalance_estimation;
    bool is_write_off;
    /// <summary>
    /// Write-off date and reason are optional; null means none was recorded.
    /// </summary>
    DateTime? write_off_date;
    string write_off_reason;
    bool is_exclude;
    bool is_available;
    bool is_at_balance;
    bool is_item_deposit;
    object claim;

    bool item_sold;
    double price_sold;
    string sold_contract_number;
    DateTime? sold_date;

    public override Type Type
    {
      get { return typeof(MassaObject); }
    }
    #region property
    public object Group
    {
      get { return group; }
      set { group = value; }
    }
    public object SubGroup
    {
      get { return subGroup; }
      set { subGroup = value; }
    }
    public string InventoryNumber
    {
      get { return inventoryNumber; }
      set { inventoryNumber = value; }
    }
    public int? MadeYear
    {
      get { return made_year; }
      set { made_year = value; }
    }
    public double? Quantity
    {
      get { return quantity; }
      set { quantity = value; }
    }
    public string QuantityUnit
    {
      get { return quantity_unit; }
      set { quantity_unit = value; }
    }
    public double PriceBalance
    {
      get { return priceBalance; }
      set { priceBalance = value; }
    }
    public double PricePermanent
    {
      get { return priceBalance_permanent; }
      set { priceBalance_permanent = value; }
    }
    public double PriceEstimation
    {
      get { return priceBalance_estimation; }
      set { priceBalance_estimation = value; }
    }
    #region is_write_off
    public bool IsWriteOff
    {
      get { return is_write_off; }
      set { is_write_off = value; }
    }
    #endregion
    public DateTime? WriteOffDate
    {
      get { return write_off_date; }
      set { write_off_date = value; }
    }
    public string WriteOffReason
    {
      get { return write_off_reason; }
      set { write_off_reason = value; }
    }
    public bool IsExclude
    {
      get { return is_exclude; }
      set { is_exclude = value; }
    }
    public bool IsAvailable
    {
      get { return is_available; }
      set { is_available = value; }
    }
    #region is_on_balance
    public bool IsAtBalance
    {
      get { return is_at_balance; }
      set { is_at_balance = value; }
    }
    #endregion
    public bool IsItemDeposit
    {
      get { return is_item_deposit; }
      set { is_item_deposit = value; }
    }
    public object Claim
    {
      get { return claim; }
      set { claim = value; }
    }





    public bool ItemSold
    {
      get { return item_sold; }
      set { item_sold = value; }
    }
    public double PriceSold
    {
      get { return price_sold; }
      set { price_sold = value; }
    }
    public string SoldContractNumber
    {
      get { return sold_contract_number; }
      set { sold_contract_number = value; }
    }
    public DateTime? SoldDate
    {
      get { return sold_date; }
      set { sold_date = value; }
    }
    #endregion
    public MassaObject()
        : base()
    {

    }


    /// <summary>
    /// Group and SubGroup are assigned first. Each setter only stores its value, so the order has
    /// no effect on the result. Nullable values such as MadeYear, WriteOffDate and SoldDate pass
    /// through as null.
    /// </summary>
    public void CopyTo(IMassaObject massa)
    {
      massa.Group = Group;
      massa.SubGroup = SubGroup;
      massa.Number = Number;
      massa.Name = Name;
      massa.InventoryNumber = InventoryNumber;
      massa.MadeYear = MadeYear;
      massa.Quantity = Quantity;
      massa.QuantityUnit = QuantityUnit;
      massa.PriceBalance = PriceBalance;
      massa.PricePermanent = PricePermanent;
      massa.PriceEstimation = PriceEstimation;
      massa.WriteOffDate = WriteOffDate;
      massa.WriteOffReason = WriteOffReason;
      massa.IsExclude = IsExclude;
      massa.IsAvailable = IsAvailable;
      massa.IsAtBalance = IsAtBalance;
      massa.Claim = Claim;
      massa.PriceSold = PriceSold;
      massa.SoldContractNumber = SoldContractNumber;
      massa.SoldDate = SoldDate;
      massa.Note = Note;
    }
  }
}
