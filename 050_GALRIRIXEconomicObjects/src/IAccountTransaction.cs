/*
 * Declares the contracts for account transactions, for the IMassa item kinds (object, cash, NDS
 * and debtor debt) and for the home that creates them. Each IEOHome Add method takes an
 * ITransaction and returns the new item as the matching interface. The import code casts a home to
 * IEOHome to build its importer and its Smart.Home wrapper. Every item interface here extends the
 * same base set of IObject, IEconomicItem, INoteable, IDeleteable, IEditable and IGroupName. The
 * four IMassa subtypes add their own fields on top of Number and Name.
 */
using System;

using OBVEVO.Common.CS.BLL;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects {
	public interface IAccountTransaction : IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName {
		string Category { get; set; }
		string SubCategory { get; set; }
		string DoumentNumber { get; set; }
		string Contact { get; set; }
		string DocumentType { get; set; }
		/// <summary>
		/// The amount is a plain double; whether an item is income or outcome is carried by its
		/// concrete type, not by the sign of this value.
		/// </summary>
		double Amount { get; set; }
		DateTime DateDocument { get; set; }
		DateTime DateTransaction { get; set; }
		string BasePayment { get; set; }
		UIParameter Account { get; set; }
		object DeptorAccount { get; set; }
	} //	IAccountTransaction

	public interface IEOHome : IHome, GALRIRIX.Economic.Import.IHomeBase, GALRIRIX.Economic.Import.ICustomFields, GALRIRIX.Economic.Import.ICustomFieldsManipulation {
		/// <summary>
		/// Both methods return the same interface, so callers tell income from outcome only by the
		/// concrete class, as PreviewRow does with its Income check.
		/// </summary>
		IAccountTransaction AddIncome(ITransaction t);
		IAccountTransaction AddOutcome(ITransaction t);
		IMassaObject AddMassaObject(ITransaction t);
		IMassaCash AddMassaCash(ITransaction t);
		IMassaNDS AddMassaNDS(ITransaction t);
		IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t);
	} //	IEOHome

	public interface IMassa : IObject, IEconomicItem, INoteable, IDeleteable, IEditable, IGroupName {
		int Number { get; set; }
		string Name { get; set; }
	} //	IMassa

	public interface IMassaCash : IMassa {
		double Amount { get; set; }
		string QuantityUnit { get; set; }
		int TypeCash { get; set; }
		object Bank { get; set; }
	} //	IMassaCash

	public interface IMassaDeptorsDebt : IMassa {
		string Debitor { get; set; }
		string DebitorAddress { get; set; }
		string INN { get; set; }
		double Amount { get; set; }
		/// <summary>
		/// Nullable, unlike the two transaction dates, so a debt record may have no date at all.
		/// </summary>
		DateTime? Date { get; set; }
		double AssessedValue { get; set; }
		bool IsExclude { get; set; }
	} //	IMassaDeptorsDebt

	public interface IMassaNDS : IMassa {
		double Amount { get; set; }
	} //	IMassaNDS

	public interface IMassaObject : IMassa {
		object Group { get; set; }
		object SubGroup { get; set; }
		string InventoryNumber { get; set; }
		/// <summary>
		/// MadeYear and Quantity are nullable, so an object can lack them while its prices are
		/// always present.
		/// </summary>
		int? MadeYear { get; set; }
		double? Quantity { get; set; }
		string QuantityUnit { get; set; }
		double PriceBalance { get; set; }
		double PricePermanent { get; set; }
		double PriceEstimation { get; set; }
		DateTime? WriteOffDate { get; set; }
		string WriteOffReason { get; set; }
		bool IsExclude { get; set; }
		bool IsAvailable { get; set; }
		bool IsAtBalance { get; set; }
		object Claim { get; set; }
		double PriceSold { get; set; }
		string SoldContractNumber { get; set; }
		DateTime? SoldDate { get; set; }
	} //	IMassaObject
} //	GALRIRIX.Economic.Objects
