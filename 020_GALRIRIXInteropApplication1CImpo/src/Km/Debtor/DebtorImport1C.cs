/*
 * Builds one debtor item for each counterparty subconto that has a positive summed balance on the
 * listed accounts at the chosen date. Each item is appended to the caller's list and announced
 * through AppendKmItem. Subconto codes that are not found in the reference are skipped, and
 * Interrupt is checked between steps.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Subkonto;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
	/// <summary>
	/// Summary description for DebtorImport1C.
	/// </summary>
	public class DebtorImport1C : KmImportFrom1C, ITaskImport1C
	{
		private const string IdentifierSubcontoCoAgent = "Контрагенты";

		protected DebtorImport1C(DateTime Date):base()
		{
			this.date = Date;
		}


		public DebtorImport1C(ref IList refKmItems, DateTime Date) : this(Date)
		{
			this.m_KmItems = refKmItems;
		}


		#region Impliment ITaskImport1C


		public string NameTask
		{
			get { return "Import DebtorDep from 1C application";}
		}


		public void Import(IServer1C Server1C)
		{
			// Compare returns a value greater than 0 only when the date is later than the server's
			// calculated period end, so an equal date is accepted.
			if (DateTime.Compare(this.date, Server1C.EndOfCalculatedPeriodBT())>0)
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

			if (Interrupt) return;

			this.OnBeginImportKm();

			if (Interrupt) return;

			IReference refCoAgent = 
				Server1C.CreateReference("Справочник."+IdentifierSubcontoCoAgent);

			this._itogi = Server1C.CreateBookkeepingTotals();
			this._itogi.UseSubconto(IdentifierSubcontoCoAgent);
			this._itogi.DoQuery(this.date, this.date, "60;62;76");
			this._itogi.SelectSubconto(1, "Группа");
			
			KmItemDebtorDebt km = null;
			while(this._itogi.GetSubconto(1))
			{
				// The reads of refCoAgent below rely on this lookup having just succeeded for the
				// current subconto code; codes that are not found skip the row.
				if (!refCoAgent.FindByCode(this._itogi.Subconto().Code))
					continue;

				if (Interrupt) return;
				
				km = new KmItemDebtorDebt();
				
				km.Name = refCoAgent.Description;
				km.InventoryNumber = refCoAgent.Code;
				km.Adress = refCoAgent.GetAttrib("ЮридическийАдрес").ToString().Trim();

				// The attribute is trimmed, split on backslash, slash or space, and only the first
				// part is kept: "123/456" yields "123".
				string[] innStrings = refCoAgent.GetAttrib("ИНН").ToString().Trim().Split(new char[]{'\\', '/', ' '});
				km.INN = innStrings[0].Trim();


				this._itogi.SelectAccounts();

				while(this._itogi.GetAccount())
				{
					// Currency account rows are left out of the balance sum.
					if (_itogi.Account.IsCurrency)
					{
						continue;
					}
					

					km.PriceBalance += this._itogi.FDB();
				}

				km.Comment = "Импортировано из 1С";

				if (Interrupt) return;

				// Only a positive total produces an item, so counterparties with zero or negative
				// totals are dropped.
				if (km.PriceBalance > 0)
				{
					this.AddKmItem(km);
					this.OnAppendKmItem(km);
				}
			}

			this.OnEndImportKm();
		
		}

		#endregion
	}
}
