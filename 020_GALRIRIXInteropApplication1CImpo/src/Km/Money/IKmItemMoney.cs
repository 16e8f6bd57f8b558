namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// описание объекта Kм. Объектов ДС.
	/// </summary>
	public enum MoneyAccountType
	{
		/// <summary>
		/// Cash import always uses CASH.
		/// </summary>
		CASH,
		BANK,
		OTHER
	}

	public interface IKmItemMoney
	{
		/// <summary>
		/// Does not extend IKmItem; money items get IKmItem through KmItem.
		/// </summary>
		MoneyAccountType MoneyType {get;}
		string Valuta {get;}
		IBankAccountRefItem BankAccount{get;}
		string TypeAccount {get;}
	}
}
