/*
 * Builds one material item for each material subconto in the bookkeeping totals on the listed
 * account at the chosen date. For each subconto code found in the materials reference, it reads
 * the name and code. It then loads the unit of measure to get its short and full names, and sums
 * the balance and, on quantity accounts, the quantity over the account rows. Every material found
 * is added, whatever its balance.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Subkonto;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
	/// <summary>
	/// Summary description for MaterialImportFrom1C.
	/// </summary>
	public class MaterialImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		private const string SubcontoMaterial = "Материалы";


		protected MaterialImportFrom1C(DateTime Date):base()
		{
			this.date = Date;
		}


		public MaterialImportFrom1C(ref IList refKmItems, DateTime Date) : this(Date)
		{
			this.m_KmItems = refKmItems;
		}


		#region Impliment ITaskImport1C


		public string NameTask
		{
			get { return "Import material from 1C application";}
		}


		public void Import(IServer1C Server1C)
		{
			if (DateTime.Compare(this.date, Server1C.EndOfCalculatedPeriodBT())>0)
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

			this.OnBeginImportKm();

			if (Interrupt) return;

			//спавочник материалы
			IReference refMaterial = Server1C.CreateReference("Справочник.Материалы");
			refMaterial.SelectItems(false);
			refMaterial.UseDate(this.date, false);//устанавливается параметр работы со справочником -> отбор по времени

			// Единицы измерения
			IReference refUnit = new GALRIRIX.Interop.Application1C.Objects.Reference(Server1C);

			this._itogi = Server1C.CreateBookkeepingTotals();
			this._itogi.UseSubconto(SubcontoMaterial, "", 1, false);
			this._itogi.DoQuery(this.date, this.date, "10");
			this._itogi.SelectSubconto(1, "Группа");
			
			KmItemMaterial km = null;
			while(this._itogi.GetSubconto(1))
			{
				if (!refMaterial.FindByCode(this._itogi.Subconto().Code))
					continue;

				if (Interrupt) return;
				
				km = new KmItemMaterial();
				
				km.Name = refMaterial.Description;
				km.InventoryNumber = refMaterial.Code;

				((IUpdate)refUnit).Update(refMaterial.GetAttrib("ЕдиницаИзмерения"));
				// refUnit is one object reused for every material; the Update just above repoints
				// it at this material's unit, so both unit reads belong to the current iteration.
				km.CountUnit = refUnit.Description;
				km.FullUnitName = refUnit.GetAttrib("ПолнНаименование").ToString().Trim();

					_itogi.SelectAccounts();
					
					while(_itogi.GetAccount())
					{
					
						// Added rather than assigned, so balances of all account rows are summed.
						km.PriceBalance += _itogi.FDB();
					
						// Only quantity-tracking account rows add their FDB("A") figure to Count,
						// so rows giving 3 and 2 produce a count of 5.
						if (_itogi.Account.IsAmount)
							km.Count += _itogi.FDB("A");
					}

				AddKmItem(km);
				OnAppendKmItem(km);

			}

			this.OnEndImportKm();
		}

		#endregion
	}
}
