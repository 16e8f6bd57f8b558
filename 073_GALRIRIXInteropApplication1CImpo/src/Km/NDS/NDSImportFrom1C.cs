/*
 * Reads the balances of account 19 at one date and adds one KmItemNDS per account row to the
 * caller's list, each named "НДС" and carrying its debit balance. Interrupt is checked only before
 * the query starts. No calculated-period check is made.
 */
using System;
using System.Collections;

using OBVEVO.Common.CS.Sys;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Interfaces;
namespace GALRIRIX.Interop.Application1C.Import.Km.NDS
{
	/// <summary>
	/// задача получения данных об НДС
	/// </summary>
	public class NDSImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		/// <summary>
		/// Sets only the date. The list comes from the public constructor.
		/// </summary>
		protected NDSImportFrom1C(DateTime Date) : base()
		{
			this.date = Date;
		}
		public NDSImportFrom1C(ref IList refKmItems, DateTime Date) : this( Date )
		{
			m_KmItems = refKmItems;
		}

		#region просто методы интерфейса ItaskImport1c
		/// <summary>
		/// наименование задачи
		/// </summary>
		public string NameTask { get { return "Import money from 1C application"; } }
		/// <summary>
		/// задача для процесса ImportFrom1c
		/// </summary>
		/// <param name="Server1C">объект 1с</param>
		public void Import(IServer1C Server1C)
		{
			if( Interrupt )
			{
				return;
			}
			OnBeginImportKm();
			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.DoQuery( date, date, "19");
			_itogi.SelectAccounts();
			// Each account row gives a separate item rather than a sum. With no rows, only
			// BeginImportKm and EndImportKm are raised.
			while( _itogi.GetAccount() )	//перебор КМ
			{
				KmItemNDS Kmitem = new KmItemNDS();
				Kmitem.Name	= "НДС";
				Kmitem.PriceBalance	= _itogi.FDB();
				Kmitem.InventoryNumber = "";
				AddKmItem( Kmitem );
				OnAppendKmItem( Kmitem );
			}
			OnEndImportKm();
		}
		#endregion
	}
}
