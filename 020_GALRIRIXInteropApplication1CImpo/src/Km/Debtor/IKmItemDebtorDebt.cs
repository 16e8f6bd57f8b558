using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
	/// <summary>
	/// описание объекта Km. Объектов Дебиторская задолженность.
	/// </summary>
	public interface IKmItemDebtorDebt : IKmItem
	{
		/// <summary>
		/// Debtor details; Count is always 1 for these items.
		/// </summary>
		string Adress{get;}
		string INN{get;}
		DateTime DebtDate{get;}
	}
}
