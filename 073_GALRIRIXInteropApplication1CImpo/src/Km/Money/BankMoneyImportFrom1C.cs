/*
 * Reads bank and cash balances at one date from the 1C bookkeeping totals. Each balance becomes a
 * KmItemMoney, added to the caller's list and announced by event. For each bank-account subconto
 * that is found in the directory, it loads the account and bank details and sums the debit
 * balances of all the account's rows. Currency rows are converted by rate and multiplicity. One
 * cash item from account 50 is then added. Interrupt is checked between steps, and leaving early
 * skips EndImportKm.
 */
using System;
using System.Collections;

using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// задача получения данных из книги движения денежных средств
	/// </summary>
	public class BankMoneyImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		private log4net.ILog log;
		/// <summary>
		/// Sets only the date. The list stays unset until the public constructor assigns it.
		/// </summary>
		protected BankMoneyImportFrom1C(DateTime Date) : base()
		{
			log = log4net.LogManager.GetLogger( typeof( BankMoneyImportFrom1C ) );
			this.date = Date;
		}
		/// <summary>
		/// Only the list reference is stored, so added items appear in the caller's list.
		/// </summary>
		public BankMoneyImportFrom1C(ref IList refKmItems, DateTime Date) : this( Date )
		{
			m_KmItems = refKmItems;
		}

		#region просто методы интерфейса ItaskImport1c
		/// <summary>
		/// наименование задачи
		/// </summary>
		public string NameTask { get { return "Import bank money from 1C application"; } }
		/// <summary>
		/// задача для процесса ImportFrom1c
		/// </summary>
		/// <param name="Server1C">объект 1с</param>
		public void Import( IServer1C Server1C)
		{
			// A date after the end of the calculated period throws before any event is raised.
			if (DateTime.Compare(date, Server1C.EndOfCalculatedPeriodBT()) > 0)
			{
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");
			}
			// BeginImportKm fires before the first Interrupt check, so an interrupted task raises
			// Begin without End.
			OnBeginImportKm();
			if( Interrupt )
			{
				///если пользователь прерывает метод импорта
				return;///покидаем!
			}
			IReference references;
			// These wrappers are created once and pointed at each new value through
			// IUpdate.Update, rather than being created per account.
			IReference refbank = new Reference(Server1C);
			// Created on the first currency row only.
			IReference reference_valuta = null;
            IEnum enumref = new GALRIRIX.Interop.Application1C.Objects.Enum(Server1C);
            references = Server1C.CreateReference("Справочник.БанковскиеСчета");
            references.SelectItems(false);
            references.UseDate(date, true);
			///- получение счетов бух учета.

			this._itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto("БанковскиеСчета");
			_itogi.DoQuery( date, date );
			_itogi.SelectSubconto(1, "Группа");
			///- перебор банковских счетов

			KmItemMoney Kmitem = null;
			// Walks the first-level subconto values. A value with no directory entry for its code
			// is skipped with no item.
			while( _itogi.GetSubconto(1) )
			{
                if (references.FindByCode(_itogi.Subconto().Code, 0))
				{
					if( Interrupt )
					{
						///если пользователь прерывает метод импорта
						return;///покидаем!
					}
					BankAccountRefItem bank_ref_item = new BankAccountRefItem();
					bank_ref_item.name = references.Description; 
					bank_ref_item.code = references.Code; 
                    bank_ref_item.Account = references.GetAttrib("Номер").ToString();
                    ((IUpdate)refbank).Update(references.GetAttrib("БанкОрганизации"));
					BankRefItem bank_item = new BankRefItem(); // банк
					bank_item.name = refbank.Description;
					bank_item.bik = refbank.Code;
                    bank_item.legaladdress = refbank.GetAttrib("Адрес").ToString();
                    bank_item.phone = refbank.GetAttrib("Телефоны").ToString();
                    bank_item.corr = refbank.GetAttrib("КоррСчет").ToString();
					bank_ref_item.Bank = bank_item;

					Kmitem = new KmItemMoney();
					// The name has a trailing space after the bank name.
					Kmitem.Name = string.Format("Остатки на р/с №{0} в банке {1} ", bank_ref_item.Account, bank_ref_item.Bank.name);
                    ((IUpdate)enumref).Update(references.GetAttrib("ТипСчета"));
					Kmitem.TypeAccount = enumref.Identifier();			
					Kmitem.MoneyType = MoneyAccountType.BANK;
					Kmitem.BankAccount = bank_ref_item;
					///- перебор счетов бух учета

					_itogi.SelectAccounts();
					// Each account row adds to PriceBalance, so the item keeps the total of all
					// rows.
					while(_itogi.GetAccount())
					{
						if( _itogi.SelectCurrencies() && _itogi.GetCurrency())
						{
							///если есть базах валюты

							if (reference_valuta == null)
							{
								reference_valuta = new Reference(Server1C);
							}
							((IUpdate)reference_valuta).Update(_itogi.Currency);

							// Overwritten on every currency row, so the last currency read is
							// kept.
							Kmitem.Valuta =   reference_valuta.Description;

							double course =  (double) ((IReference) reference_valuta.GetAttrib("Курс")).GetValue(date);
							double multiplicity =  (double) ((IReference) reference_valuta.GetAttrib("Кратность")).GetValue(date);

							// Example: a debit balance of 1000 at a rate of 90 with multiplicity 1
							// adds 1000 × 90 / 1 = 90000. The rate and multiplicity are read for
							// the import date.
							double balance = _itogi.FDB();
							balance = balance * course; ;
							
							try
							{
								balance = balance / multiplicity; 
							}
							catch (Exception ee)
							{
							    log.Error(ee.Message, ee);
							}
							Kmitem.PriceBalance += balance;
						}
						else
						{
							///если нет
							Kmitem.PriceBalance += _itogi.FDB();
						}

					}
					
					// Leaving here drops the current item, which has not yet been added.
					if( Interrupt )
					{
						///если пользователь прерывает метод импорта
						return;///покидаем!
					}
					///- добавлем запись в список KmItems

						AddKmItem( Kmitem );
						// Listeners receive a clone, while the list holds the original object.
						OnAppendKmItem( Kmitem );
				}
			}
			///касса
			_itogi.DoQuery( date, date, "50"); //счет бух учета «КАССА» начинается с 50

			// Only the first account row of the account-50 query is used, so at most one cash item
			// is added.
			_itogi.SelectAccounts();
			if(_itogi.GetAccount())
			{
				Kmitem = new KmItemMoney();
				Kmitem.Name = "Отстаток в кассе";
				Kmitem.PriceBalance	= _itogi.FDB();
				Kmitem.Valuta		= "рубль";
				// A cash item has an empty inventory number and no bank account, and its currency
				// is fixed as "рубль".
				Kmitem.InventoryNumber = "";
				Kmitem.BankAccount = null;
				Kmitem.MoneyType = MoneyAccountType.CASH;
				///- добавлем запись в список KmItems

				AddKmItem( Kmitem );
				OnAppendKmItem( Kmitem );
			}
			// Reached only when neither loop returned early.
			OnEndImportKm();
		}
		#endregion
	}
}
