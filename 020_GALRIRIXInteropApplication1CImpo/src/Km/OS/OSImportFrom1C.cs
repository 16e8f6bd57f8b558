/*
 * Builds one OS item for each OS subconto in the bookkeeping totals on the listed account at the
 * chosen date, keeping only codes found in the reference. For each one it strips carriage returns
 * from the name, sums balances over the account rows and takes the staff value from matching
 * subconto rows. It also converts the reference's group attribute to an int. Interrupt is checked
 * before and after each lookup and after each item.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Subkonto;
using GALRIRIX.Interop.Application1C.Interfaces;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{
	/// <summary>
	/// Summary description for OSImportFrom1C.
	/// </summary>
	public class OSImportFrom1C: KmImportFrom1C, ITaskImport1C
	{
		private const string SubcontoNameOS = "ОсновныеСредства";

		public OSImportFrom1C(DateTime Date):base()
		{
			this.date = Date;

		}

		public OSImportFrom1C(ref IList KmItems, DateTime Date) : this(Date)
		{
			m_KmItems = KmItems;
		}


		#region Impliment ITaskImport1C


		public string NameTask
		{
			get { return "Import OS from 1C application";}
		}


		public void Import(IServer1C Server1C)
		{
			if (DateTime.Compare(this.date, Server1C.EndOfCalculatedPeriodBT())>0)
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

			this.OnBeginImportKm();

			//справочник "Основные Средства и Вложения"
			IReference refOSs = 
				Server1C.CreateReference("СправочникСсылка.СтатьиВложений");
			refOSs.SelectItems(false);
			refOSs.UseDate(this.date, false);

			// выборка итогов по субконто "ОсновныеСредства"
			_itogi = Server1C.CreateBookkeepingTotals();
			
			this._itogi.DoQuery(this.date, this.date, "08.03");
			this._itogi.UseSubconto(SubcontoNameOS, "", 1, false);
			this._itogi.SelectSubconto(1, "Группа");//"Группа"-устанавливает тип выборки (выбирается только держатель/Да или нет)
			
			//создание объекта хранения ОС
			KmItemOS km = null;
			while(this._itogi.GetSubconto(1))
			{
				if (Interrupt) return;

				if (!refOSs.FindByCode(this._itogi.Subconto().Code))
					continue;

				if (Interrupt) return;
				
				km = new KmItemOS();
				
				string name = refOSs.Description;
				// Carriage returns are removed, so a name stored as "A\r\nB" becomes "A\nB".
				km.Name = name.Replace("\r", "");
				km.InventoryNumber = refOSs.Code;

				this._itogi.SelectAccounts();
				
				while(this._itogi.GetAccount())
				{
					km.PriceBalance += this._itogi.FDB();//сумма с момента создания ОС на конец периода

					// Checked on every account row, so when several rows match, the last row's
					// value wins.
					string subcontoType = this._itogi.Subconto().A.Trim();

					if (subcontoType.Equals(SystemConstants.Subkonto.Staff))
					{
						km.Staff = this._itogi.Subconto().Value.Trim();
					}
				}

				// Convert.ToInt32 gives 0 for null and throws for a value it cannot convert, such
				// as a non-numeric string.
				km.IdGroupOS = Convert.ToInt32((refOSs.GetAttrib("ГруппаОСПредыдущий")));
			
				AddKmItem(km);
				OnAppendKmItem(km);

				if (Interrupt) return;
			}

			this.OnEndImportKm();
		}

		#endregion
	}
}
