/*
 * Produces VAT balance items. DoQuery queries totals for a single date on account "19" and selects
 * the accounts. Each GetNextKmItem call moves to the next account and returns a KmItemNDS holding
 * that account's FDB balance, or null when none remain.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	public class NDSImport1C: BaseImporter
	{
		public NDSImport1C()
		{
		}

		#region Import1CBase Members
		public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
		{
            m_ItogiOnDate = ItogiOnDate;

			_itogi = Server1C.CreateBookkeepingTotals();
            _itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate, "19");
            
            _itogi.SelectAccounts();
		}

		public override IKmItem GetNextKmItem()
		{
            if (!GetNextSubconto(null))
                return null;

            return new KmItemNDS()
            {
                Name = "НДС",
                PriceBalance = _itogi.FDB(),
                InventoryNumber = string.Empty,
                Comment = "Импортировано из 1С"
            };
		}

		/// <summary>
		/// Steps through accounts and ignores the reference argument, so it depends on the
		/// SelectAccounts call in DoQuery.
		/// </summary>
		protected override bool GetNextSubconto(IReference SubcontoReference)
		{
			return _itogi.GetAccount();
		}

		#endregion
	}
}
