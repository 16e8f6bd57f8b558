using System;
using System.Collections;

using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{
	/// <summary>
	/// Класс - задача импорта ОС
	/// </summary>
	public class OSImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		private log4net.ILog log;
		/// <summary>
		/// идентификатор регистра ОС
		/// "ВидАналитики.Справочник.ОсновныеСредства"
		/// </summary>
		private const string IdentifierSubcontoOS = "ОсновныеСредства";
		protected OSImportFrom1C(DateTime Date) : base()
		{
			log = log4net.LogManager.GetLogger( typeof( OSImportFrom1C ) );
			this.date = Date;
			_MinDate = DateTime.MinValue;
		}	
		public OSImportFrom1C(ref IList refKmItems, DateTime Date) : this( Date )
		{
			m_KmItems = refKmItems;
		}
        /// <summary>
        /// Дата минимальная
        /// </summary>
		private DateTime _MinDate;
		/// <summary>
		/// Наименование задачи
		/// </summary>
		public string NameTask { get { return "Import OS from 1C application"; } }
		protected DateTime MinDate { get { return _MinDate; } }
		/// <summary>
		/// задача для процесса ImportFrom1c
		/// </summary>
		/// <param name="Server1C">объект 1с</param>
		public void Import(Interfaces.IServer1C Server1C)
		{
			// The server's minimum date is the "empty date" marker used in the disposal and
			// acquisition checks below.
			_MinDate = Server1C.MinDate();
			if (DateTime.Compare(date, Server1C.EndOfCalculatedPeriodBT()) > 0)
			{
				throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");
			}
			OnBeginImportKm();
			log.Debug( "Start import" );
			if( Interrupt )
			{
				///если пользователь прерывает метод импорта
				return;///покидаем!
			}
			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.UseSubconto( IdentifierSubcontoOS );
            // A failed query is only logged, and the loop still runs over whatever the totals
            // object returns.
            if (!_itogi.DoQuery(date, date, "01,02"))
            {
                log.Error("Не удается выполнить запрос к бухгалтерским итогам!");
            }
			_itogi.SelectSubconto( 1, "Группа" );
			IEnum enumref;
            IReference references = Server1C.CreateReference("Справочник.ОсновныеСредства");
			references.SelectItems(false);
            references.UseDate(date, true);
			enumref	= new GALRIRIX.Interop.Application1C.Objects.Enum(Server1C);
			if( Interrupt )
			{
				///если пользователь прерывает метод импорта
				return;///покидаем!
			}
			while( _itogi.GetSubconto(1) )	//перебор КМ
			{
				KmItemOS Kmitem = new KmItemOS();
				try
				{
                    if (!references.FindByCode(_itogi.Subconto().Code, 0))
                        continue;
                    if (references.IsGroup()) // если папка  не записываем в список ос
                        continue;
                    else
						{
                        // Assets disposed before the import date are skipped, unless the disposal
                        // date equals MinDate, meaning no disposal date is set.
                        DateTime DateEnd = (DateTime)references.GetAttrib("ДатаВыбытия");
                        if (DateTime.Compare(DateEnd, date) < 0)
                            if (DateTime.Compare(DateEnd, _MinDate) != 0)
                                continue;
							Kmitem.InventoryNumber = references.Code;
							Kmitem.Name = references.Description;
                            Kmitem.DateCreate = (DateTime)references.GetAttrib("ДатаПриобретения");
							// If the acquisition date is empty, the commissioning date is used
							// instead.
							if( Kmitem.DateCreate == _MinDate )
                                Kmitem.DateCreate = (DateTime)references.GetAttrib("ДатаВводаВЭксплуатацию");
                            ((IUpdate)enumref).Update( references.GetAttrib("Группа") ); // получаем группу ОС
							Kmitem.IdentifierGroupOS = enumref.Identifier();
							Kmitem.IdGroupOS = (int)enumref.Number();
                            // The initial cost is a fallback. The account 01 debit balance
                            // replaces it when that row exists.
                            Kmitem.PriceBalance = (double)references.GetAttrib("ПервоначальнаяСтоимость");
                            if (_itogi.GetAccount(1, "01"))
                            {
                                Kmitem.PriceBalance = _itogi.FDB(); // сумма начисления
                                Kmitem.EndCost = Kmitem.PriceBalance;
                                if (_itogi.GetAccount(1, "02"))
                                {
                                    // бухгалтерский счет 02   -- амортизация ОС
                                    double end_cost = _itogi.FCB();

                                    // Residual value is the 01 debit balance minus the 02 credit
                                    // balance, e.g. 100000 - 35000 = 65000. It equals the 01
                                    // balance when there is no 02 row.
                                    Kmitem.EndCost = Kmitem.PriceBalance - end_cost; //сколько списана
                                }
                            }
						}
				}
				catch( Exception e )
				{
					// Any error is logged, and the partly filled item is left out.
					log.Error( "Import has error.", e );
					continue;
				}
				AddKmItem( Kmitem );
				OnAppendKmItem( Kmitem );
				if( Interrupt )
				{
					///если пользователь прерывает метод импорта
					return;///покидаем!
				}
			}
			log.Debug( "End import" );
			OnEndImportKm();
		}
	}
}
