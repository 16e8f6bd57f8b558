using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Dialogs2;
using Conversions = Microsoft.VisualBasic.CompilerServices.Conversions;
using Interaction = Microsoft.VisualBasic.Interaction;

namespace Reports
{
    // <summary>
    // Аллокация САУ по срокам наступления обязательств
    // </summary>
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class AccrualCalculator
    {
        // Запись репозитария о процедуре
        protected ManagerProcedureDataSet.ManagerProcedureRow Contract;

        // Дата начала процедуры - если используются начисления до конца периода - это дата, после которой используются
        // ставки прекрашения начислений
        protected DateTime procedureStart;

        // Дата окончания процедуры банкротства
        protected DateTime PeriodEnd;

        // График платежей по процедуре
        protected ManagerProcedureTeamDataSet Schedule;

        protected static log4net.ILog logger = log4net.LogManager.GetLogger(StringTable.bNj());

        public AccrualCalculator(ManagerProcedureDataSet.ManagerProcedureRow a)
        {
            Contract = a;
            procedureStart = a.DateValue1;
            this.PeriodEnd = ProcedureService.GetRowEffectiveDate(Contract);
            Schedule = ContractRepository.LoadContractSet(Contract.IdentifierValue4, null);
        }

        #region свойства

        public ManagerProcedureTeamDataSet.TeamTable2 Entries
        {
            get
            {
                return Schedule.TeamTable;
            }
        }
        #endregion

	    // <summary>
	    // Возвращает размер подлежащих оплате процентов из графика погашения всем САУ
	    // </summary>
	    public decimal TotalAccruedForIds(DateTime aa, System.Guid[] ab, [Optional, DateTimeConstant(599266080000000000L)] DateTime procEndingPlanned, bool useContractDate = false)
	    {
		    decimal ad = default;

		    // Оптимизация обращения к таблицам САУ
		    System.Collections.Hashtable ae = new System.Collections.Hashtable();
		    foreach (Guid af in ab)
		    {
			    if (!ae.ContainsKey(af))
				    ae.Add(af, af);
		    }

		    // The ticks constant is the same one used as the parameter default, so only an
		    // unchanged default triggers the PeriodEnd fallback.
		    DateTime ai = Conversions.ToDate(Interaction.IIf(procEndingPlanned.Equals(new DateTime(599266080000000000L)), PeriodEnd, procEndingPlanned));

		    foreach (ManagerProcedureTeamDataSet.TeamRow ak in Entries)
		    {
			    // Имеет значение только ранг очереди текущий
			    if (ak.IsParentIdNull()) continue;

			    // Оптимизация - поиск по хэшу вместо таблицы
			    if (!ae.ContainsKey(ak.ParentId)) continue;

			    // The cutoff does not depend on the row but is worked out again on every pass.
			    var al = PeriodAllocator.Earlier(aa, ai);

			    // Проверка аннулирования
			    if (ak.IsExpiresAtNull()) continue;

			    // Контроль начала учета
			    if (DateTime.Compare(ak.ExpiresAt, al) > 0) continue;

			    // Если основной долг - разовый платеж (без процентов)
			    if (ak.Quantity == 0)
			    {
				    // Проверка периода - не раньше введения процедуры
				    if (DateTime.Compare(ak.ExpiresAt, procedureStart) >= 0) ad = decimal.Add(ad, ak.Amount);
					// A row with zero Quantity adds its Amount in full, with no accrual, but only
					// when its due date is on or after procedureStart.
					continue;
			    }

			    // Определение начала периода для старта и дата окончания
			    var am = PeriodAllocator.Later(ak.ExpiresAt, procedureStart);

			    // If the cutoff is not after procedureStart, there is no accrual period, so
			    // accruing rows add nothing.
			    if (DateTime.Compare(al, procedureStart) <= 0) continue;

			    // Счетчик месяцев по периоду просрочки
			    // Если нет процентной ставки - весь период
			    if (ak.Version == 0 && !ak.IsUpdatedAtNull())
			    {
				    // A row with zero Version and an UpdatedAt value uses UpdatedAt as the end of
				    // its accrual; the other rows ask DatePickerDialog for that date.
				    ad = decimal.Add(ad, CalculateClaims(am, al, ak.UpdatedAt, ak.Amount));
			    }
			    else // если ставка по графику указана
			    {
				    // Дата прекращения периода ставки
				    var an = DatePickerDialog.SelectDate(null, Conversions.ToDate(Interaction.IIf(useContractDate, Contract.DateValue2, ai)), ak, useContractDate);
					// A MinValue result from the picker skips the row, as when nothing is chosen.
					if (DateTime.Compare(an, DateTime.MinValue) > 0)
					    ad = decimal.Add(ad, CalculateClaims(am, al, an, ak.Amount));
			    }

		    } // foreach
		    return ad;
	    }

	    // <summary>
		    // Возвращает размер подлежащих оплате процентов из графика погашения по конкретному САУ
		    // </summary>
		    public decimal TotalAccruedForId(DateTime aa, Guid ab, [Optional, DateTimeConstant(599266080000000000L)] DateTime procEndingPlanned, bool useContractDate = false)
	    {
			decimal ad = default;

			// Оптимизация обращения к таблицам САУ
			System.Collections.Hashtable ae = new System.Collections.Hashtable();
			if (!ae.ContainsKey(ab))
				ae.Add(ab, ab);

			DateTime af = Conversions.ToDate(Interaction.IIf(procEndingPlanned.Equals(new DateTime(599266080000000000L)), PeriodEnd, procEndingPlanned));

		    foreach (ManagerProcedureTeamDataSet.TeamRow ah in Entries)
			{
				// Имеет значение только ранг очереди текущий
				if (ah.IsParentIdNull()) continue;

				// Оптимизация - поиск по хэшу вместо таблицы
				if (!ae.ContainsKey(ah.ParentId)) continue;

				var ai = PeriodAllocator.Earlier(aa, af);

				// Проверка аннулирования
				if (ah.IsExpiresAtNull()) continue;

				// Контроль начала учета
				if (DateTime.Compare(ah.ExpiresAt, ai) > 0) continue;

				// Если основной долг - разовый платеж (без процентов)
				if (ah.Quantity == 0)
				{
					// Проверка периода - не раньше введения процедуры
					if (DateTime.Compare(ah.ExpiresAt, procedureStart) >= 0) ad = decimal.Add(ad, ah.Amount);
					continue;
				}

				// Определение начала периода для старта и дата окончания
				var aj = PeriodAllocator.Later(ah.ExpiresAt, procedureStart);

				if (DateTime.Compare(ai, procedureStart) <= 0) continue;

				// Счетчик месяцев по периоду просрочки
				// Если нет процентной ставки - весь период
				if (ah.Version == 0 && !ah.IsUpdatedAtNull())
				{
					ad = decimal.Add(ad, CalculateClaims(aj, ai, ah.UpdatedAt, ah.Amount));
				}
				else // если ставка по графику указана
				{
					// Дата прекращения периода ставки
					var ak = DatePickerDialog.SelectDate(null, Conversions.ToDate(Interaction.IIf(useContractDate, Contract.DateValue2, af)), ah, useContractDate);
					
					if (DateTime.Compare(ak, DateTime.MinValue) > 0)
						ad = decimal.Add(ad, CalculateClaims(aj, ai, ak, ah.Amount));
				}

			} // foreach
			return ad;
	    }

		// <summary>
		// Расчет размера платежей с начислениями для интервала платежей
		// </summary>
		private decimal CalculateClaims(DateTime procDateStart, DateTime endingDate, DateTime startingPaymentDate, decimal remainder)
		{
			decimal calculatedClaimsSum;
			if (DateTime.Compare(startingPaymentDate, procedureStart) >= 0) 
            {
				// Accrual runs from procDateStart to the earlier of the payment date and the end
				// date. Nothing accrues when the payment date is before procedureStart.
				var dateNoInterestDateStart = PeriodAllocator.Later(PeriodAllocator.Earlier(startingPaymentDate, endingDate), procDateStart);
				// Сумма продолжительности процентного периода
				var termDifTimeSpam = dateNoInterestDateStart.Subtract(procDateStart);
                
				// Размер подлежащий оплате платежа = действующий долг * кол-во дней неоплаты / 30
				calculatedClaimsSum = new decimal(Math.Round(termDifTimeSpam.TotalDays * Convert.ToDouble(remainder) / 30d, 2));
			}
			else
				calculatedClaimsSum = default;
			return calculatedClaimsSum;
		}

	}
}
