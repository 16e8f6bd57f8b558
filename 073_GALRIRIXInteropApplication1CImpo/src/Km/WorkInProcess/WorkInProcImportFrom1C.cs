using System;
using System.Collections;
using System.Reflection;

using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km.WorkInProcess
{
	/// <summary>
	/// Класс - задача импорта незавершенного строительства
	/// </summary>
	public class WorkInProcImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		private log4net.ILog log;
		/// <summary>
		/// полный идентификатор регистра объекты строительства
		/// "ВидАналитики.Справочник.ОбъектыСтроительства"
		/// </summary>
		private const string	IdentifierSubcontoWorkInProc = "ОбъектыСтроительства";

		/// <summary>
		/// Конструктор с параметрами
		/// </summary>
		/// <param name="Date">дата</param>
		protected WorkInProcImportFrom1C( DateTime Date) : base()
		{
			log = log4net.LogManager.GetLogger( typeof( WorkInProcImportFrom1C ) );
			this.date = Date;
		}
		/// <summary>
		/// Конструктор с параметрами
		/// </summary>
		/// <param name="refKmItems">список КМ</param>
		/// <param name="Date">дата</param>
		public WorkInProcImportFrom1C( ref IList refKmItems, DateTime Date) : this( Date )
		{
			m_KmItems = refKmItems;
		}

		#region String members of interfaces ItaskImport1c
		/// <summary>
		/// имя выполняемой задачи
		/// </summary>
		public string NameTask { get { return "Import WorkInProcess from 1C application"; } }
		/// <summary>
		/// задача для процесса ImportFrom1c
		/// </summary>
		/// <param name="Server1C">объект 1с</param>
		public void Import(Interfaces.IServer1C Server1C)
		{
			// A date after the end of the calculated totals period is rejected before any event
			// fires.
			if (DateTime.Compare(date, Server1C.EndOfCalculatedPeriodBT()) > 0)
			{
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");
			}
			OnBeginImportKm();
			if( Interrupt )
			{
				///если пользователь прерывает метод импорта
				return;///покидаем!
			}
			this._itogi = Server1C.CreateBookkeepingTotals();
            IReference references = Server1C.CreateReference("Справочник.ОбъектыСтроительства");
			references.SelectItems(false);
			references.UseDate(date, true);
			this._itogi.UseSubconto( IdentifierSubcontoWorkInProc );
			this._itogi.DoQuery(date, date, "08");// бухгалтерский счет 08 - строятся объекты основных средств
            _itogi.SelectSubconto(1, "Группа");
			if( Interrupt )
			{
				///если пользователь прерывает метод импорта
				return;///покидаем!
			}
			while( _itogi.GetSubconto(1))	//перебор КМ
			{
				ISubconto subconto = _itogi.Subconto(); // перебор объектов строительства

				// Codes not found in the construction directory as of the date are skipped, and no
				// item is created for them.
				if( references.FindByCode( subconto.Code, 0 ) == false ) // по  найден ли код в базе
				{
					continue; // если не найден   элемент, то пропускаем итерацию
				} // если найден  элемент идем дальше
				KmItem Kmitem = new KmItemWorkInProc();

				try
				{
					// The continue inside try skips AddKmItem, so groups never reach the list.
					if( subconto.IsGroup() ) // если папка  не записываем в список КЗ
						continue;
					Kmitem.InventoryNumber = subconto.Code;
					Kmitem.Name = subconto.Description.Trim();

					// PriceBalance is the debit balance of account 08 for this object. It stays 0
					// when there is no account row.
					_itogi.SelectAccounts();
					if (_itogi.GetAccount())
					{
						Kmitem.PriceBalance = _itogi.FDB();
					}
				}
				catch( TargetException te )
				{
					// After a TargetException the item is still added with whatever fields were
					// already set.
					log.Error( "Import has error.", te );
				}
				AddKmItem( Kmitem );
				OnAppendKmItem( Kmitem );
				if( Interrupt )
				{
					///если пользователь прерывает метод импорта
					return;///покидаем!
				}
			}
			log.Info( "End import" );
			OnEndImportKm();
		}
		#endregion
	}
}
