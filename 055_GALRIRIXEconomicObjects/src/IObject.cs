/*
 * Declares the item interfaces that IEOHome creates: account transactions and four kinds of estate
 * items. Every one of them extends IObject. The estate interfaces go through IMassa, so each also
 * has a Number and a Name. The interfaces hold only properties; the host's classes carry the
 * values.
 */
using System;

using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;


namespace GALRIRIX.Economic.Objects
{
    /// <summary>
    /// An economic object the estate and account imports handle: a noted, grouped item that can
    /// be edited and deleted. Mock.ObjectItem and the host's items implement it.
    /// </summary>
    public interface IObject : IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
    }

    /// <summary>
    /// A single income or outcome entry. Row in Step_ParseRows creates an Income or Outcome by
    /// reflection and casts it to this interface. It then fills the properties through cell parsers
    /// and uses Contact as the preview row's name.
    /// </summary>
    public interface IAccountTransaction : IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        string DoumentNumber { get; set; }
        string Contact { get; set; }
        string DocumentType { get; set; }
        double Amount { get; set; }
        DateTime DateDocument { get; set; }
        DateTime DateTransaction { get; set; }
        string BasePayment { get; set; }
        string Category { get; set; }
        string SubCategory { get; set; }
        UIParameter Account { get; set; }
        object DeptorAccount { get; set; }
    }

    /// <summary>
    /// The shared base of the four estate kinds, so code can read Number and Name without knowing
    /// which kind it has.
    /// </summary>
    public interface IMassa : IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        int Number { get; set; }
        string Name { get; set; }
    }

    public interface IMassaObject : IMassa, IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        object Group { get; set; }
        object SubGroup { get; set; }
        string InventoryNumber { get; set; }
        /// <summary>
        /// The nullable properties can hold no value at all. A plain double such as PriceBalance
        /// instead defaults to 0 when it is not set.
        /// </summary>
        Nullable<int> MadeYear { get; set; }
        Nullable<double> Quantity { get; set; }
        string QuantityUnit { get; set; }
        double PriceBalance { get; set; }
        double PricePermanent { get; set; }
        double PriceEstimation { get; set; }
        Nullable<DateTime> WriteOffDate { get; set; }
        string WriteOffReason { get; set; }
        bool IsExclude { get; set; }
        bool IsAvailable { get; set; }
        bool IsAtBalance { get; set; }
        Object Claim { get; set; }
        double PriceSold { get; set; }
        string SoldContractNumber { get; set; }
        Nullable<DateTime> SoldDate { get; set; }
    }

    public interface IMassaCash : IMassa, IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        double Amount { get; set; }
        string QuantityUnit { get; set; }
        int TypeCash { get; set; }
        Object Bank { get; set; }
    }

    public interface IMassaNDS : IMassa, IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        double Amount { get; set; }
    }

    /// <summary>
    /// IsExclude appears here and on IMassaObject, but the two interfaces declare it separately. A
    /// class that implements both therefore has to satisfy both declarations.
    /// </summary>
    public interface IMassaDeptorsDebt : IMassa, IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName
    {
        string Debitor { get; set; }
        string DebitorAddress { get; set; }
        string INN { get; set; }
        double Amount { get; set; }
        Nullable<DateTime> Date { get; set; }
        double AssessedValue { get; set; }
        bool IsExclude { get; set; }
    }

}
