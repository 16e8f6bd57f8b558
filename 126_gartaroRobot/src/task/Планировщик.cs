/*
 * Derives the open task list for a procedure from stored case data. The public
 * Запланировать_фронт_задач overloads store the procedure and the caller's list in fields,
 * dispatch on the procedure type to one of four planners, then remove tasks already recorded as
 * missed. Each planner reads letters, replies, EFRSB messages, claims, meetings and solved tasks
 * from дела, computes deadlines with the за/через helpers and passes candidates to Запланировать,
 * which skips solved tasks and drops ones overdue by more than 14 days. Build_timeline and
 * ВсеЗадачи stand apart: one prints a date-sorted event history, the other formulates sample tasks
 * of each kind.
 */
using GARTARO.Robot.task;
using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot.task
{
	/// <summary>
	/// One planning run overwrites the процедура and фронт_задач fields that every private planner
	/// reads, so runs on a single instance must not overlap, and the private helpers only make
	/// sense inside a run.
	/// </summary>
	public class Планировщик : IПланировщик
	{
		/// <summary>
		/// The procedure being planned; every сформулировать call binds it to the new task. Set by
		/// Запланировать_процедуру and ВсеЗадачи and never cleared, so it keeps the last procedure
		/// planned.
		/// </summary>
		private Процедура процедура;
		/// <summary>
		/// The caller's own list, not a copy: Запланировать appends straight into it, which is how
		/// tasks from several procedures accumulate in one list.
		/// </summary>
		private List<IЗадача> фронт_задач;
		private ILog _log = LogManager.GetLogger(typeof(Планировщик));

		/// <summary>
		/// Builds task objects from a task type, a type string, a deadline, an optional
		/// configurator and the procedure.
		/// </summary>
		IПостановщик постановщик { get; set; }
		/// <summary>
		/// Source of all case data and of Задача_решена, which the planners use to tell whether a
		/// formulated task already has a recorded solution.
		/// </summary>
		IДела дела { get; set; }
		IРегистратор_изменений РегистраторИзменений { get; set; }
		/// <summary>
		/// Supplies "now" for the 14-day planning windows, the overdue cutoff in Запланировать and
		/// the one-month no-reply checks.
		/// </summary>
		ITimeProvider TimeProvider { get; set; }


		public Планировщик(IПостановщик постановщик, IДела дело,
			IРегистратор_изменений регистраторИзменений, ITimeProvider timeProvider)
		{
			this.постановщик = постановщик;
			РегистраторИзменений = регистраторИзменений;
			дела = дело;
			TimeProvider = timeProvider;
		}

		/// <summary>
		/// The Для, В_банк and По_шаблону factories return configurators handed to постановщик
		/// together with the task type; each casts the task to a capability interface, so the
		/// chosen task type must implement it or the cast throws InvalidCastException when the
		/// configurator runs.
		/// </summary>
		Action<IЗадача> Для(Собрание собрание)
		{
			return delegate (IЗадача задача) {
				((IДля_собрания)задача).собрание = собрание;
			};
		}

		Action<IЗадача> Для(Инвентаризация инвентаризация)
		{
			return delegate (IЗадача задача) {
				((IДля_инвентаризации)задача).инвентаризация = инвентаризация;
			};
		}

		Action<IЗадача> Для(Торги торги)
		{
			return delegate (IЗадача задача) {
				((IДля_торгов)задача).торги = торги;
			};
		}

		/// <summary>
		/// Used only for failure tasks, carrying the exception text into the Сбой task.
		/// </summary>
		Action<IЗадача> Для(string ex)
		{
			return delegate (IЗадача задача) {
				((IДля_ошибки)задача).ex = ex;
			};
		}

		/// <summary>
		/// Sets bank name and account together, so each account gets its own configured request
		/// task.
		/// </summary>
		Action<IЗадача> В_банк(string наименование_банка, string счет)
		{
			return delegate (IЗадача задача) {
				((IДля_банка)задача).Наименование_банка = наименование_банка;
				((IДля_банка)задача).Счет = счет;
			};
		}

		Action<IЗадача> По_шаблону(Исходящее.Шаблон шаблон_исходящего)
		{
			return delegate (IЗадача задача) {
				((IПо_шаблону_исходящего)задача).шаблон_исходящего = шаблон_исходящего;
			};
		}

		/// <summary>
		/// Sets creditor and claim together, so the task type must implement both IДля_кредитора
		/// and IДля_требования.
		/// </summary>
		Action<IЗадача> Для(Требование требование, Кредитор кредитор)
		{
			return delegate (IЗадача задача) {
				((IДля_кредитора)задача).кредитор = кредитор;
				((IДля_требования)задача).требование = требование;
			};
		}

		/// <summary>
		/// Binds a meeting and one creditor, so meeting notices are formulated per creditor.
		/// </summary>
		Action<IЗадача> Для(Собрание собрание, Кредитор участник)
		{
			return delegate (IЗадача задача) {
				((IДля_собрания)задача).собрание = собрание;
				((IДля_кредитора)задача).кредитор = участник;
			};
		}

		/// <summary>
		/// Starts an "n units before" date expression; the unit and whether only working days count
		/// come from the method chained after it, as in за(15).дней_до(d).
		/// </summary>
		static DateTimeExtensions.За_число за(int ачисло)
		{
			return DateTimeExtensions.За(ачисло);
		}

		/// <summary>
		/// Counterpart of за for "n units after", as in через(5).рабочих_дней_после(d).
		/// </summary>
		static DateTimeExtensions.Через_число через(int ачисло)
		{
			return DateTimeExtensions.Через(ачисло);
		}
		/// <summary>
		/// Collects the creditors behind the claims returned with the flag true, one per distinct
		/// КредиторID: three claims from two creditors yield two Кредитор objects.
		/// </summary>
		private List<Кредитор> GetIncludedCreditors(string procedureId)
		{
			return дела.ВсеТребования(procedureId, true)
						.Select((Требование c) => c.КредиторID).Distinct()
						.Select(i => дела.Кредитор(i)).ToList();
		}


		/// <summary>
		/// Sets the shared fields before dispatching, since every planner reads them; a procedure
		/// type outside the four handled cases adds nothing to the list.
		/// </summary>
		void Запланировать_процедуру(Процедура _процедура, List<IЗадача> _фронт_задач)
		{
			процедура = _процедура;
			фронт_задач = _фронт_задач;

			switch (процедура.типПроцедуры)
			{
				case Процедура.ТипПроцедуры.Н:
					Запланировать_Наблюдение();
					break;
				case Процедура.ТипПроцедуры.КП:
					Запланировать_Конкурсное_производство();
					break;
				case Процедура.ТипПроцедуры.РД:
					Запланировать_Реструктуризацию_долгов();
					break;
				case Процедура.ТипПроцедуры.РИ:
					Запланировать_Реализацию_имущества();
					break;
			}
		}
		/// <summary>
		/// Looks the procedure up by the Guid's default string form.
		/// </summary>
		public Процедура ПолучитьПроцедуру(Guid manproc_id)
		{
			return дела.Процедура(manproc_id.ToString());
		}

		/// <summary>
		/// Plans into managerList itself and returns the same list. Each missed task from дела
		/// removes at most one planned task: the first whose formulation plus " до " plus its
		/// deadline's long date in the current culture equals the missed task's formulation and
		/// whose procedure ID matches. So a task worded X with deadline D is dropped only if a
		/// missed task worded "X до &lt;D as long date&gt;" exists for that procedure.
		/// </summary>
		public List<IЗадача> Запланировать_фронт_задач(List<IЗадача> managerList, Процедура proc)
		{
			List<IЗадача> front_задач = managerList;
			List<IЗадача> пропущенныеЗадачи = new List<IЗадача>();
			Запланировать_процедуру(proc, front_задач);

			пропущенныеЗадачи = дела.ВсеПропущенныеЗадачи(proc.ID);
			foreach (var пропущеннаяЗадача in пропущенныеЗадачи)
			{
				var задача = front_задач.FirstOrDefault(t => $"{t.Формулировка} до {t.К_сроку.ToLongDateString()}" == пропущеннаяЗадача.Формулировка
				&& t.ПроцедураID == пропущеннаяЗадача.ПроцедураID);
				if (задача != null)
				{
					front_задач.Remove(задача);
				}
			}
			return front_задач;
		}
		/// <summary>
		/// All procedures share managerList. A failure in one procedure is logged with the debtor's
		/// name and replaced by a Сбой task, and planning continues with the next; tasks the failed
		/// run had already appended stay in the list.
		/// </summary>
		public List<IЗадача> Запланировать_фронт_задач(List<IЗадача> managerTaskList, List<Процедура> proc)
		{
			foreach (var p in proc)
			{
				try
				{
					Запланировать_фронт_задач(managerTaskList, p);
				}
				catch (Exception ex)
				{
					_log.Error("Ошибка при получении задач для процедуры " + p.Должник.Наименование, ex);
					managerTaskList.Add(запланировать_задачу_при_сбое(ex.ToString()));
				}
			}
			return managerTaskList;
		}
		/// <summary>
		/// Formulated against the current процедура field, due now, and returned for the caller to
		/// append directly rather than through Запланировать, so the solved and overdue checks do
		/// not apply.
		/// </summary>
		private IЗадача запланировать_задачу_при_сбое(string ex)
		{
			var задача = сформулировать(typeof(Сбой), "managerTaskError",
					Для(ex), System.DateTime.Now);

			return задача;
		}

		/// <summary>
		/// Public but reads the процедура field, so it only works after a planning run has set it.
		/// The deadline is 10 working days after the decision date, replaced by 3 for РД, Н and РИ,
		/// so 10 is kept only for other types such as КП.
		/// </summary>
		public void Запланировать_объявление_в_ЕФРСБ_о_введении_процедуры()
		{
			var сообщение_о_введении_процедуры_в_ефрсб = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "BeginExecutoryProcess");
			var задача_по_размещению_объявления_в_ефрсб = сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_введении_процедуры), "elrolor",
				через(10).рабочих_дня_после(процедура.Дата_результативной_части));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РД ||
				процедура.типПроцедуры == Процедура.ТипПроцедуры.Н ||
				процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
			{
				задача_по_размещению_объявления_в_ефрсб =
				 сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_введении_процедуры), "elrolor",
									 через(3).рабочих_дня_после(процедура.Дата_результативной_части));
			}
            // Publication is planned when no BeginExecutoryProcess message exists or it came out
            // later than 15 working days after the decision, and the task is unsolved; otherwise
            // the follow-up data task is considered.
            if ((сообщение_о_введении_процедуры_в_ефрсб == null ||
				(сообщение_о_введении_процедуры_в_ефрсб.PublishDate > через(15).рабочих_дня_после(процедура.Дата_результативной_части)))
				&& дела.Задача_решена(задача_по_размещению_объявления_в_ефрсб) == null)
			{
				Запланировать(задача_по_размещению_объявления_в_ефрсб);

			}
			else
			{
                задача_по_размещению_объявления_в_ефрсб = дела.Задача_решена(задача_по_размещению_объявления_в_ефрсб);
				// The follow-up counts from the solve date when the publication task was solved,
				// else from the message date; the else branch is reached with an unsolved task
				// only when a timely message exists, so the message is then present.
				var датаЕФРСБ = задача_по_размещению_объявления_в_ефрсб?.ДатаРешения ?? сообщение_о_введении_процедуры_в_ефрсб.PublishDate;
				var задачи_по_данным_о_введении = сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Данные_о_введении), "another",
									 через(1).рабочих_дня_после(датаЕФРСБ));
				// The data task is due one working day after that date and is added only while
				// unsolved and while ПроверитьДатуПубликацииЕфрсб reports false.
				if (дела.Задача_решена(задачи_по_данным_о_введении) == null && дела.ПроверитьДатуПубликацииЕфрсб(процедура.ID) == false) Запланировать(задачи_по_данным_о_введении);
			}
		}

		/// <summary>
		/// The deadline is 10 days after the procedure's end date. The task is planned when no
		/// Other message exists or it is later than 8 working days past that deadline, and only
		/// from 14 days before the deadline: for end date E the deadline is E+10 and the task
		/// appears from E−4 onward.
		/// </summary>
		void Запланировать_публикацию_в_СМИ_о_результатах_процедуры()
		{
			var сообщение_о_результатах_процедуры_в_ефрсб = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "Other");
			var осуществление_публикации_в_СМИ_до = через(10).дней_после(процедура.Дата_окончания);
			if (сообщение_о_результатах_процедуры_в_ефрсб == null
				|| сообщение_о_результатах_процедуры_в_ефрсб.PublishDate > через(8).рабочих_дня_после(осуществление_публикации_в_СМИ_до))
				if (TimeProvider.Now >= за(14).дней_до(осуществление_публикации_в_СМИ_до))
				{
					Запланировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_результах_процедуры), "elrolor",
						осуществление_публикации_в_СМИ_до);
				}
		}

		void Запланировать_публикацию_в_СМИ___о_введении_процедуры()
		{
			// An existing letter made with this template counts as the order already placed.
			var обращение_в_СМИ_на_публикацию_о_введении_процедуры = Дела.ВсеИсходящие(дела, процедура, Исходящее.Шаблон.В_Коммерсант).FirstOrDefault();
			// 10 working days after the decision by default; 3 for РИ, РД and Н, so 10 remains
			// only for other types such as КП.
			var дата_срок = через(10).рабочих_дней_после(процедура.Дата_результативной_части);
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ ||
				процедура.типПроцедуры == Процедура.ТипПроцедуры.РД ||
				процедура.типПроцедуры == Процедура.ТипПроцедуры.Н)
				дата_срок = через(3).рабочих_дней_после(процедура.Дата_результативной_части);
			var задача_заказа_СМИ_на_публикацию_о_введении_процедуры =
					сформулировать(typeof(Публикация_в_коммерсанте.О_введении_процедуры.Заказать), "mailOutCom", дата_срок);
			//запрос о публикации
			if (обращение_в_СМИ_на_публикацию_о_введении_процедуры != null || !Запланировать(задача_заказа_СМИ_на_публикацию_о_введении_процедуры))
			{
				var решение_задачи_на_заказ_публикации = дела.Задача_решена(задача_заказа_СМИ_на_публикацию_о_введении_процедуры);
				var датаОтправки = DateTime.Now;
				// The send date is the order task's solve date when no letter exists, otherwise
				// the letter's send date; registration is then due 11 days later, and only while
				// ПроверитьДатуПубликацииКоммерсанта reports false.
				if (обращение_в_СМИ_на_публикацию_о_введении_процедуры == null && решение_задачи_на_заказ_публикации != null)
					датаОтправки = решение_задачи_на_заказ_публикации.ДатаРешения;
				else
					датаОтправки = обращение_в_СМИ_на_публикацию_о_введении_процедуры != null ? обращение_в_СМИ_на_публикацию_о_введении_процедуры.ДатаОтправки : дата_срок;
				var статЗапись = дела.ПроверитьДатуПубликацииКоммерсанта(процедура.ID);
				if (статЗапись == false) Запланировать(typeof(Публикация_в_коммерсанте.О_введении_процедуры.Зарегистрировать), "another", через(11).дней_после(датаОтправки));

			}
		}

		/// <summary>
		/// For each template, plans a send task due к_сроку when no letter with that template
		/// exists. Returns true only if each template has either a letter or a solved send task and
		/// each query template's letter has a reply; a missing letter with an unsolved task, or an
		/// unanswered query, turns it false.
		/// </summary>
		private bool Запланировать_начальные_запросы_уведомления(DateTime к_сроку, params Исходящее.Шаблон[] шаблоны_запросов_уведомлений)
		{
			var расчетный_баланс_готов = true;
			foreach (var шаблон in шаблоны_запросов_уведомлений)
			{
				var обращения_в_к = Дела.ВсеИсходящие(дела, процедура, шаблон);
				var обращение_в = обращения_в_к.FirstOrDefault();
				var задача_на_обращение_в = сформулировать(typeof(Отправить_уведомление_запрос), "mailOut",
					По_шаблону(шаблон),
					к_сроку);
				// When no letter exists but the send task is solved, Запланировать returns false
				// and the query branch finds no letter, so nothing more happens for that template.
				if (обращение_в == null && Запланировать(задача_на_обращение_в)) расчетный_баланс_готов = false;
				else if (шаблон.Является_запросом)
				{
					if (обращение_в != null)
					{
						var ответ = дела.ОтветНа(обращение_в.ID);
						if (ответ == null)
						{
							var датаОтправки = обращение_в.ДатаОтправки;
							//весьма условное применение
							if (через(1).месяц_после(датаОтправки) <= TimeProvider.Now)
							{
								датаОтправки = через(1).месяц_после(датаОтправки);

								var реакция_на_отсутствие_ответа = сформулировать(typeof(Отреагировать_на_отсутствие_ответа), "another",
									По_шаблону(шаблон), через(5).рабочих_дней_после(датаОтправки));
								if (дела.Задача_решена(реакция_на_отсутствие_ответа) == null) Запланировать(реакция_на_отсутствие_ответа);
							}
							// An unanswered query keeps the result false even before the one-month
							// mark.
							расчетный_баланс_готов = false;
						}
					}
				}
			}
			return расчетный_баланс_готов;
		}
		/// <summary>
		/// Bank requests wait for a reply to the В_ИФНС query; without that letter or its reply
		/// nothing is planned. Each account then gets a request due 5 working days after the
		/// reply's receipt date.
		/// </summary>
		void Запланировать_запросы_в_банки()
		{
			var запрос_в_администрацию = Дела.ВсеИсходящие(дела, процедура, Шаблон.В_ИФНС).FirstOrDefault();
			if (запрос_в_администрацию != null)
			{
				var ответ_администрации = дела.ОтветНа(запрос_в_администрацию.ID);
				if (ответ_администрации != null)
				{
					var обработанные_к = Дела.ВсеИсходящие(дела, процедура, Шаблон.В_банк);

					foreach (var банковскийСчет in дела.ВсеСчета(процедура.ID))
					{
						var срок_для_банков = через(5).рабочих_дней_после(ответ_администрации.ДатаПолучения);
						// Existing bank letters match by recipient equal to the bank name, so one
						// letter to a bank counts for every account held there, even though tasks
						// are per account.
						var обращение_в = обработанные_к.FirstOrDefault(r => r.Получатель == банковскийСчет.Банк);
						var обращение_в_банк =
							сформулировать(typeof(Отправить_уведомление_запрос_в_банк),
							"mailOutFromBank",
							В_банк(банковскийСчет.Банк,банковскийСчет.Счёт),
							 срок_для_банков);

						if (обращение_в == null && дела.Задача_решена(обращение_в_банк) == null)
						{
							Запланировать(обращение_в_банк);
							// Reached only when no bank letter exists and the request is unsolved;
							// the reaction task follows the same one-month rule as other queries,
							// counted from the request deadline instead of a send date.
							if (через(1).месяц_после(срок_для_банков) <= TimeProvider.Now)
							{
								срок_для_банков = через(1).месяц_после(срок_для_банков);

								var реакция_на_отсутствие_ответа = сформулировать(typeof(Отреагировать_на_отсутствие_ответа_банка), "another",
									В_банк(банковскийСчет.Банк, банковскийСчет.Счёт), через(5).рабочих_дней_после(срок_для_банков));
								if (дела.Задача_решена(реакция_на_отсутствие_ответа) == null) Запланировать(реакция_на_отсутствие_ответа);
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Plans per-claim tasks over every claim returned with the flag false. The callback is
		/// consulted only for Н; РД uses its own rule and КП and РИ keep the 31-day default, so the
		/// callbacks those planners pass have no effect here.
		/// </summary>
		void Запланировать_задачи_по_кредиторам(Func<Публикация, Требование, DateTime> крайний_срок_возражений)
		{
			var всеТребования = дела.ВсеТребования(процедура.ID, false);
			foreach (var требование in всеТребования)
			{
				var кредитор = дела.Кредитор(требование.КредиторID);
				// Default review deadline: 31 days after the claim was received.
				var задача_представить_заключение = сформулировать(typeof(Проанализировать_новое_требование_кредитора), "creditorClaim",
					Для(требование, кредитор), через(31).дней_после(требование.ДатаПолучения));

				// For Н and РД with an introduction publication on file the deadline moves: Н uses
				// the callback, РД uses 16 days after publication plus 2 months.
				if (процедура.типПроцедуры == Процедура.ТипПроцедуры.Н ||
					процедура.типПроцедуры == Процедура.ТипПроцедуры.РД)
                {
					var публикация_о_введении_процедуры = дела
									 .ВсеПубликации(процедура.ID).FirstOrDefault();
					if (публикация_о_введении_процедуры != null)
					{
						var датаВключенияТребования = через(2).месяца_после(публикация_о_введении_процедуры.Дата);
						задача_представить_заключение =
							сформулировать(typeof(Проанализировать_новое_требование_кредитора), "creditorClaim",
							Для(требование, кредитор), процедура.типПроцедуры == Процедура.ТипПроцедуры.Н ? крайний_срок_возражений(публикация_о_введении_процедуры, требование) : через(16).дней_после(датаВключенияТребования));
					}
				}
				if (дела.Задача_решена(задача_представить_заключение) == null) Запланировать(задача_представить_заключение);
				// For КП and РИ an EFRSB announcement of the claim is due 5 working days after
				// receipt; the lookup passes only the debtor and the ReceivingCreditorDemand type,
				// not the creditor, so any such message found suppresses the task for every claim.
				if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП ||
					процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
				{
					var requests = дела.ВсеЕфрсбСообщения(процедура.Должник.Id)
						.Where(m => m.MessageType == "ReceivingCreditorDemand").ToList();
					Efrsb_message_record efrsbMessages = null;
					if (requests.Count > 0)
					{
						efrsbMessages = GetCreditorNameinEFRSBMsg(requests, кредитор.Наименование);
					}

					var фиксацияПоступленияТребованияВЕФРСБ = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "ReceivingCreditorDemand");
					if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП ||
						процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
					{
						var задача_на_бубликацию_поступления_требования =
							сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_получении_требования_кредитора),
							"elrolor",
							Для(требование, кредитор),
							через(5).рабочих_дней_после(требование.ДатаПолучения));
						if (фиксацияПоступленияТребованияВЕФРСБ == null
						&& дела.Задача_решена(задача_на_бубликацию_поступления_требования) == null) Запланировать(задача_на_бубликацию_поступления_требования);
					}
				}
			}
		}

		/// <summary>
		/// Each other representative gets a notice due dt unless that notice is already solved.
		/// </summary>
		void Запланировать_ск_для_иных_представителей(DateTime dt, Собрание собрание, List<Кредитор> иныеКредиторы)
		{

			foreach (var кр in иныеКредиторы)
			{
				var задача_уведомить_об_СК = сформулировать(typeof(Собрание_кредиторов.Уведомить),
			"notifyCreditorAssembly", Для(собрание, кр), dt);
				if (дела.Задача_решена(задача_уведомить_об_СК) == null) Запланировать(задача_уведомить_об_СК);
			}
		}
		/// <summary>
		/// Plans around a single meeting: a held meeting gets a results announcement, an unheld one
		/// gets creditor notices and a meeting announcement.
		/// </summary>
		void Запланировать_собрание_кредиторов(Собрание собрание)
		{
			if (собрание.Проведено)
			{
				var публикация_на_ефрсб_о_результатах_собрания = дела.ПолучитьЕфрсбСообщение(
					процедура.Должник.Id, "MeetingResult");

				// Results announcement due 5 working days after the meeting, 3 for РД and РИ;
				// planned when no MeetingResult message exists or it was published more than 10
				// working days after the meeting.
				var осуществление_публикации = через(5).рабочих_дней_после(собрание.Дата);
				if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РД ||
					процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
				{
					осуществление_публикации = через(3).рабочих_дней_после(собрание.Дата);
				}
				if (публикация_на_ефрсб_о_результатах_собрания == null
				|| публикация_на_ефрсб_о_результатах_собрания.PublishDate > через(10).рабочих_дней_после(собрание.Дата))
					Запланировать(
						typeof(Опубликовать_на_ЕФРСБ_объявление.О_результатах_собрания_кредиторов),
						"elrolor",
						Для(собрание),
						осуществление_публикации
				);
			}
			else
			{
				var уведомленияОНазначенииСК = дела.ВсеУведомления(процедура.ID, Исходящее.Шаблон.Уведомление_о_СК.ToString());
				var датаСобрания = собрание.Дата;
				// Notices are planned only while the meeting date has not passed. A creditor
				// counts as notified when a Уведомление_о_СК notice addressed to its exact name
				// was sent on or before the meeting date; the rest get a notice due 15 days before
				// the meeting.
				if (TimeProvider.Now <= датаСобрания)
				{
					var включенныеВРТТКредиторы = GetIncludedCreditors(процедура.ID);

					foreach (var кредитор in включенныеВРТТКредиторы)
					{
						if (!уведомленияОНазначенииСК.Any
						(r => r.Получатель == кредитор.Наименование && r.ДатаОтправки <= собрание.Дата))
						{
							Запланировать(typeof(Собрание_кредиторов.Уведомить),
								"notifyCreditorAssembly", Для(собрание, кредитор),
								за(15).дней_до(датаСобрания));
						}
					}
					Запланировать_ск_для_иных_представителей(за(15).дней_до(датаСобрания),
						собрание, СписокИныхКредиторов.GetAnotherCreditores(процедура));//Отправление иным участникам
				}
				// The meeting announcement is due 15 days before and is checked even after the
				// meeting date has passed; it is skipped only if a Meeting message was published
				// no later than 5 working days after the meeting date.
				var обращение_в_ЕФРСБ_о_собрании_кредиторов = дела.ПолучитьЕфрсбСообщение(
					процедура.Должник.Id, "Meeting");
				if (обращение_в_ЕФРСБ_о_собрании_кредиторов == null
				|| обращение_в_ЕФРСБ_о_собрании_кредиторов.PublishDate > через(5).рабочих_дней_после(датаСобрания))
				{
					Запланировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_собрании_кредиторов),
						"elrolor",
						Для(собрание),
						за(15).дней_до(датаСобрания)
					);
				}
			}
		}

		/// <summary>
		/// Both overloads bind the task to the current процедура field, so they must run after it
		/// is set.
		/// </summary>
		IЗадача сформулировать(Type тип_задачи, string taskType, Action<IЗадача> настроить_дополнительно, DateTime к_сроку)
		{
			return постановщик.сформулировать(тип_задачи, taskType, к_сроку, настроить_дополнительно, процедура);
		}

		IЗадача сформулировать(Type тип_задачи, string taskType, DateTime к_сроку)
		{
			return постановщик.сформулировать(тип_задачи, taskType, к_сроку, процедура);
		}

		/// <summary>
		/// Wrapper overloads formulate with the current procedure and pass the task straight to
		/// Запланировать, returning its result.
		/// </summary>
		private bool Запланировать(Type тип_задачи, string taskType, Action<IЗадача> дополнительно_настроить, DateTime к_сроку)
		{
			return Запланировать(this.сформулировать(тип_задачи, taskType, дополнительно_настроить, к_сроку));
		}

		private bool Запланировать(Type type, string taskType, DateTime к_сроку)
		{
			return Запланировать(сформулировать(type, taskType, к_сроку));
		}

		/// <summary>
		/// Returns false only when the task is already solved, and callers read false as exactly
		/// that. An unsolved task returns true but joins the front only if its deadline plus 14
		/// days is not before now: due at D, it is left out once now passes D+14 days, still
		/// returning true. No duplicate check is made, so a task planned twice in one run appears
		/// twice.
		/// </summary>
		bool Запланировать(IЗадача задача)
		{
			if (дела.Задача_решена(задача) != null)
			{
				return false;
			}
			else
			{
				if (через(14).дней_после(задача.К_сроку) >= TimeProvider.Now)
				{
					фронт_задач.Add(задача);
				}
				return true;
			}
		}

		/// <summary>
		/// One timeline line: the date in the current culture's short date format, a space, then
		/// the description.
		/// </summary>
		struct TimelineEntry
		{
			public readonly DateTime date;
			public readonly string description;

			public TimelineEntry(DateTime date, string description)
			{
				this.date = date;
				this.description = description;
			}
			public override string ToString()
			{
				return $"{date.ToString("d")} {description}";
			}
		}

		/// <summary>
		/// Uses a local процедура that shadows the field, so it leaves the planning state
		/// untouched. Gathers dated events from letters, replies, EFRSB messages, claims, the first
		/// publication, meetings, analyses, inventories and trades, sorts them by date and joins
		/// them with CRLF; List.Sort is not stable, so events on the same date may come out in any
		/// order.
		/// </summary>
		public string Build_timeline(string procedureId)
		{
			List<TimelineEntry> timeline_entries = new List<TimelineEntry>();

			var процедура = дела.Процедура(procedureId);

			timeline_entries.Add(new TimelineEntry(процедура.Дата_начала, $"Зарегистрирована процедура {процедура.тип.Полностью} над {процедура.Должник.Наименование}"));
			timeline_entries.Add(new TimelineEntry(процедура.Дата_окончания, $"Окончание процедуры {процедура.тип.Полностью}"));

			// Bank requests name the recipient, meeting notices quote it, and other letters use
			// the template's name.
			foreach (var исходящее in дела.ВсеИсходящие(процедура.ID, null))
			{
				string description;
				if (исходящее.По(Шаблон.В_банк))
					description = $"Отправлен Запрос в {исходящее.Получатель}";
				else if (исходящее.По(Шаблон.Уведомление_о_СК))
					description = $"Отправлено Уведомление о СК \"{исходящее.Получатель}\"";
				else
					description = $"Отправлено {исходящее.По_шаблону().Наименование}";

				timeline_entries.Add(new TimelineEntry(исходящее.ДатаОтправки, description));
			}

			foreach (var входящее in дела.ВсеВходящие(процедура.ID, null))
			{
				string description;
				// A reply linked by ЗапросID is described through its request; otherwise an
				// incoming type names the template, and the sender is the last resort.
				if (!string.IsNullOrEmpty(входящее.ЗапросID))
				{
					var запрос = дела.Исходящее(входящее.ЗапросID);
					if (запрос.По(Шаблон.В_банк))
						description = $"Получен ответ на Запрос в {запрос.Получатель}";
					else
						description = $"Получен ответ на {запрос.По_шаблону().Наименование}";
				}
				else if (!string.IsNullOrEmpty(входящее.Тип))
					description = $"Получен {Исходящее.Шаблон.Типа(входящее.Тип).Наименование}";
				else
					description = $"Получено входящее от {входящее.Отправитель}";

				timeline_entries.Add(new TimelineEntry(входящее.ДатаПолучения, description));
			}

			foreach (var сообщение in дела.ВсеЕфрсбСообщения(процедура.Должник.Id))
			{
				timeline_entries.Add(new TimelineEntry(сообщение.PublishDate, $"Опубликовано сообщение в ЕФРСБ {сообщение.MessageType}"));
			}

			foreach (var требование in дела.ВсеТребования(процедура.ID, null))
			{
				var кредитор = дела.Кредитор(требование.КредиторID);
				timeline_entries.Add(new TimelineEntry(требование.ДатаПолучения, $"Получено ТК \"{кредитор.Наименование}\""));
				// Included claims contribute a second entry on the inclusion date.
				if (требование.Включено)
					timeline_entries.Add(new TimelineEntry(требование.ДатаВключения, $"ТК \"{кредитор.Наименование}\" включено в РТК"));
			}

			var публикация = дела.ВсеПубликации(процедура.ID).FirstOrDefault();
			if (публикация != null)
			{
				timeline_entries.Add(new TimelineEntry(публикация.Дата, $"Публикация в \"{публикация.СМИ}\""));
				// Derived milestones are counted in calendar days from the first publication for Н
				// (30, 45 and 75 days) and two months for КП; other types add only the publication
				// itself.
				if (процедура.типПроцедуры == Процедура.ТипПроцедуры.Н)
				{
					timeline_entries.Add(new TimelineEntry(публикация.Дата.AddDays(30), "Окончание приёма ТК"));
					timeline_entries.Add(new TimelineEntry(публикация.Дата.AddDays(45), "Окончание приёма возражений на ТК"));
					timeline_entries.Add(new TimelineEntry(публикация.Дата.AddDays(75), "Завершение формирования ТК для 1СК"));
				}
				else if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				{
					timeline_entries.Add(new TimelineEntry(публикация.Дата.AddMonths(2), "Закрытие РТК"));
				}
			}

			foreach (var собрание in дела.ВсеСобрания(процедура.ID))
			{
				timeline_entries.Add(new TimelineEntry(собрание.ДатаНазначения, "Назначено СК"));
				if (собрание.Проведено)
					timeline_entries.Add(new TimelineEntry(собрание.Дата, "Проведено СК"));
			}

			foreach (var анализ in дела.ВсеАнализы(процедура.ID))
			{
				timeline_entries.Add(new TimelineEntry(анализ.Дата, "Проведен Финанализ"));
			}

			foreach (var ивентаризация in дела.ВсеИнвентаризации(процедура.ID))
			{
				timeline_entries.Add(new TimelineEntry(ивентаризация.Дата, "Проведена инвентаризация"));
			}

			foreach (var торги in дела.ВсеТорги(процедура.ID))
			{
				timeline_entries.Add(new TimelineEntry(торги.ДатаОткрытия, "Открыты торги"));
				timeline_entries.Add(new TimelineEntry(торги.ДатаЗавершения, "Завершены торги"));
			}

			timeline_entries.Sort((a, b) => a.date.CompareTo(b.date));

			return string.Join("\r\n", timeline_entries.Select(t => t.ToString()).ToArray());
		}

		/// <summary>
		/// Parses each message body as XML with no resolver, so external references are not
		/// fetched, and compares every BankruptFirm element's ShortName attribute with the creditor
		/// name after deleting double quotes and spaces: X "Y" matches XY. Returns the first
		/// matching message; with no match it returns a new empty record rather than null, and a
		/// body that is not valid XML throws XmlException.
		/// </summary>
		private Efrsb_message_record GetCreditorNameinEFRSBMsg(List<Efrsb_message_record> messages, string creditorName)
		{
			foreach (var m in messages)
			{
				XmlDocument doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.LoadXml(m.Body);
				XmlElement root = doc.DocumentElement;
				XmlNodeList bankruptFirmNodes = root.GetElementsByTagName("BankruptFirm");

				foreach (XmlNode node in bankruptFirmNodes)
				{
					string сreditorNameinEFRSBMsg = node.Attributes.GetNamedItem("ShortName").Value.ToString();
					if (сreditorNameinEFRSBMsg.Replace("\"", "").Replace(" ", "") == creditorName.Replace("\"", "").Replace(" ", ""))
					{
						return m;
					}
				}
			}
			return new Efrsb_message_record();
		}

		/// <summary>
		/// Sets the процедура field and formulates one task of each kind, mostly with dates
		/// relative to the current clock, adding type-specific kinds only for matching procedure
		/// types. Nothing is checked against дела and Запланировать is not used, so solved status
		/// and the overdue cutoff do not apply and the shared front list is untouched.
		/// </summary>
		public List<IЗадача> ВсеЗадачи(Процедура _процедура)
		{
			this.процедура = _процедура;
			var now = DateTime.Now;
			List<IЗадача> task_list = new List<IЗадача>();
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_введении_процедуры), "elrolor", DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Данные_о_введении), "another", DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Публикация_в_коммерсанте.О_введении_процедуры.Заказать), "another",
				через(11).дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Публикация_в_коммерсанте.О_введении_процедуры.Зарегистрировать), "another",
				через(11).дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Отправить_уведомление_запрос), "mailOut",
				this.По_шаблону(Шаблон.В_Администрацию), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Отреагировать_на_отсутствие_ответа), "another",
				this.По_шаблону(Шаблон.В_Администрацию), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Отправить_уведомление_запрос_в_банк), "mailOutFromBank",
				this.В_банк("название банка", "0000000000"), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Отреагировать_на_отсутствие_ответа_банка), "another",
				this.В_банк("название банка", "0000000000"), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Проанализировать_новое_требование_кредитора), "creditorClaim",
									 this.Для(new Требование(), new Кредитор { Наименование = "" }), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_получении_требования_кредитора),
				"elrolor", this.Для(new Требование(), new Кредитор { Наименование = "" }),
				DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.Уведомить), "notifyCreditorAssembly",
				this.Для(new Собрание(), new Кредитор { Наименование = "" }), DateTime.Now));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_собрании_кредиторов),
				"elrolor",
				this.Для(new Собрание()), за(15).дней_до(DateTime.Now)));

			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_результах_процедуры), "elrolor",
				через(10).дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Сотрудников.Уведомить_об_увольнении), "another",
				через(1).месяц_после(now)));
			task_list.Add(this.сформулировать(typeof(Сотрудников.Уволить), "another", через(2).месяца_после(now).AddDays(1)));
			task_list.Add(this.сформулировать(typeof(Провести_инвентаризацию), "inventarization", через(3).месяца_после(now)));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Об_инвентаризации), "elrolor", Для(new Инвентаризация()), через(3).рабочих_дня_после(now)));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Об_оценке), "elrolor", через(2).рабочих_дня_после(now)));
			task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.Назначить), "creditorAssembly", за(14).дней_до(now)));
			task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.Провести), "creditorAssembly", now));
			task_list.Add(this.сформулировать(typeof(Отправить_отчёт_в_СРО), "CRO", now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
				task_list.Add(this.сформулировать(typeof(Принять_банковские_карты), "another", через(1).дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Направить_отчёт_кредиторам), "another", now));
			task_list.Add(this.сформулировать(typeof(Заблокировать_банковские_карты), "another", через(1).дней_после(now)));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
				task_list.Add(this.сформулировать(typeof(Уведомить_кредиторов.О_введении_РИ), "another",
					через(15).дней_после(процедура.Дата_результативной_части)));
			task_list.Add(this.сформулировать(typeof(Провести_оценку_имущества), "another", через(3).месяца_после(now)));
			task_list.Add(this.сформулировать(typeof(Реализовать_имущество), "sellProperty", now));
			task_list.Add(this.сформулировать(typeof(Погасить_требования_кредиторов), "payClaim", now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
				task_list.Add(this.сформулировать(typeof(Отправить_в_АС_отчёт_о_РИ), "AC", now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РД)
				task_list.Add(this.сформулировать(typeof(Уведомить_кредиторов.О_введении_РД), "another",
					через(15).рабочих_дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Провести_финансовый_анализ), "finAnalysis", now));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_признаках_фиктивного_предумышленного_банкротства), "elrolor",
														   через(3).рабочих_дня_после(now)));
			task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.Отчитаться_в_АС), "AC",
				Для(new Собрание()), через(5).рабочих_дней_после(now)));
			task_list.Add(this.сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_результатах_собрания_кредиторов), "elrolor",
				Для(new Собрание()), now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				task_list.Add(this.сформулировать(typeof(Отправить_в_АС_отчёт_о_КП), "another", now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				task_list.Add(this.сформулировать(typeof(Отправить_в_СРО_отчёт_о_КП), "another", now));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.ПровестиПоИнвентаризации), "creditorAssembly", через(1).дней_после(now)));
			if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
				task_list.Add(this.сформулировать(typeof(Собрание_кредиторов.НазначитьПоИнвентаризации), "creditorAssembly", через(1).дней_после(now)));
			return task_list;
		}


		/// <summary>
		/// Steps run in a fixed order against the shared fields; later steps reuse earlier lookups,
		/// such as the inventory record that sets the meeting scheduling date.
		/// </summary>
		void Запланировать_Конкурсное_производство()
		{
			Запланировать_объявление_в_ЕФРСБ_о_введении_процедуры();
			// After the two introduction publications, initial queries follow with a deadline of 5
			// working days after the decision date, whereas Н, РИ and РД count from the start
			// date.
			Запланировать_публикацию_в_СМИ___о_введении_процедуры();

			//задачи_согласно_определению_арбитражного_суда_о_введении_процедуры
			Запланировать_начальные_запросы_уведомления(через(5).рабочих_дней_после(процедура.Дата_результативной_части),
				Шаблон.В_Администрацию,
				Шаблон.В_Ростехнадзор,
				Шаблон.В_Росавиацию,

				Шаблон.В_Роспатент,
				Шаблон.В_ГИБДД,
				Шаблон.В_ГИМС,
				Шаблон.В_Гостехнадзор,

				Шаблон.В_ИФНС,
				Шаблон.В_СФР,
				Шаблон.В_Росимущество,
				Шаблон.В_Росреестр,
				Шаблон.В_ССП,
				Шаблон.Руководителю,
				Шаблон.В_ЕГРН,
				Шаблон.В_БТИ
			);

			// The dismissal notice is due a month after the decision; once it is solved, dismissal
			// is planned for two months and one day after the solve date, so solved at R it is due
			// at R+2 months+1 day.
			var задача_на_уведомить_об_увольнении_сотрудников =
				сформулировать(typeof(Сотрудников.Уведомить_об_увольнении),
					"another", через(1).месяц_после(процедура.Дата_результативной_части));
			if (!Запланировать(задача_на_уведомить_об_увольнении_сотрудников))
            {
				Запланировать(typeof(Сотрудников.Уволить),
						"another", через(2).месяца_после(дела.Задача_решена(задача_на_уведомить_об_увольнении_сотрудников)
						.ДатаРешения).AddDays(1));
			}
			// The inventory counts as done when a record exists or its task, due 3 months after
			// the decision, is solved. A solved task with no record yields a local Инвентаризация
			// whose date and valuation date both equal the solve date.
			var an_inventarisations = дела.ВсеИнвентаризации(процедура.ID).FirstOrDefault();
			var inventarisations_task = сформулировать(typeof(Провести_инвентаризацию), "inventarization", через(3).месяца_после(процедура.Дата_результативной_части));
			var решение_по_inventarisations_task_готово = дела.Задача_решена(inventarisations_task);
			if (an_inventarisations != null || !Запланировать(inventarisations_task))
			{
				if (решение_по_inventarisations_task_готово != null && an_inventarisations == null)
				{
					an_inventarisations = new Инвентаризация();
					an_inventarisations.Дата = решение_по_inventarisations_task_готово.ДатаРешения;
					an_inventarisations.ДатаОценки = решение_по_inventarisations_task_готово.ДатаРешения;
				}
				var уведомление_ефрсб_об_инвентаризации = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "PropertyInventoryResult");
				var задача_по_опубликовать_на_ЕФРСБ_объявление_об_инвентаризации =
					сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Об_инвентаризации),
					"elrolor", Для(an_inventarisations),
					через(3).рабочих_дня_после(an_inventarisations.Дата));
				// The announcement is due 3 working days after the inventory; the valuation step
				// is reached once a PropertyInventoryResult message was published before 8 working
				// days after the inventory, or the announcement task is solved.
				if ((уведомление_ефрсб_об_инвентаризации != null &&
					уведомление_ефрсб_об_инвентаризации.PublishDate < через(8).рабочих_дня_после(an_inventarisations.Дата)) ||
					!Запланировать(задача_по_опубликовать_на_ЕФРСБ_объявление_об_инвентаризации))
				{

					// The valuation announcement is due 2 working days after the valuation date
					// and is considered only when the valuation is not earlier than the inventory;
					// a locally built inventory always passes since both dates are equal. It is
					// skipped if a PropertyEvaluationReport message appeared within 8 working days
					// of the valuation date.
					if (an_inventarisations.Дата <= an_inventarisations.ДатаОценки)
					{
						var уведомление_об_оценке = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "PropertyEvaluationReport");
						if (уведомление_об_оценке == null || (уведомление_об_оценке.PublishDate > через(8).рабочих_дня_после(an_inventarisations.ДатаОценки)))
							Запланировать(typeof(Опубликовать_на_ЕФРСБ_объявление.Об_оценке), "elrolor",
								через(2).рабочих_дня_после(an_inventarisations.ДатаОценки));
					}
				}
			}

			Запланировать_запросы_в_банки();

			// For КП the callback is ignored by Запланировать_задачи_по_кредиторам, so claim
			// reviews keep the 31-day deadline.
			Запланировать_задачи_по_кредиторам(
				(Публикация публикация_о_введении_процедуры, Требование требование) 
				=> через(30).дней_после(требование.ДатаПолучения));

			// Reports to АС and СРО are due 5 working days before the court hearing when one is
			// set, else before the end date, and are planned only from 14 days before that
			// deadline.
			DateTime крайний_срок_рассмотрения_заявлений = процедура.Дата_судебного_заседания != default(DateTime) ?
				за(5).рабочих_дней_до(процедура.Дата_судебного_заседания) : за(5).рабочих_дней_до(процедура.Дата_окончания);
			if (TimeProvider.Now >= за(14).дней_до(крайний_срок_рассмотрения_заявлений))
			{
				var задача_направить_заключение_в_ас = сформулировать(typeof(Отправить_в_АС_отчёт_о_КП), "another", крайний_срок_рассмотрения_заявлений);
				if (дела.Задача_решена(задача_направить_заключение_в_ас) == null)
				{
					Запланировать(задача_направить_заключение_в_ас);
				}
				var задача_направить_заключение_в_сро = сформулировать(typeof(Отправить_в_СРО_отчёт_о_КП), "another", крайний_срок_рассмотрения_заявлений);
				if (дела.Задача_решена(задача_направить_заключение_в_сро) == null)
				{
					Запланировать(задача_направить_заключение_в_сро);
				}
			}

			// Scheduling date: a month after the inventory when a dated inventory is known, else 4
			// months after the decision; the ПровестиПоИнвентаризации task is due a day after it
			// and appears from 15 days before it.
			var дата_назначения_собрания = an_inventarisations != null && an_inventarisations.Дата != default(DateTime)
				? через(1).месяц_после(an_inventarisations.Дата)
				: через(4).месяца_после(процедура.Дата_результативной_части);

			var задача_назначить_собрания = сформулировать(typeof(Собрание_кредиторов.ПровестиПоИнвентаризации), "creditorAssembly", через(1).дней_после(дата_назначения_собрания));
			if (дела.Задача_решена(задача_назначить_собрания) == null && TimeProvider.Now >= за(15).дней_до(дата_назначения_собрания)) Запланировать(задача_назначить_собрания);
			{
				var настоящий_момент = TimeProvider.Now;
				// Meetings dated from three months ago onward, future ones included, in date
				// order. The fallback meeting is the last one дела returns overall, whatever its
				// age.
				var собрания_в_3_мес_до_настоящего_момента = дела.ВсеСобрания(процедура.ID)
					.Where(собрание => собрание.Дата >= (за(3).месяца_до(настоящий_момент))).OrderBy(собрание => собрание.Дата);
				var собрание_позже_настоящего_момента = дела.ВсеСобрания(процедура.ID).LastOrDefault();
				bool just_plan = true;
				bool the_meeting_has_been_held_first = false;
				// Default next meeting: 3 months and 1 day after the decision. The loop moves it
				// to 3 months after each held meeting in the window and stops at the first unheld
				// future meeting, which is remembered and blocks the plain plan.
				var desit_date = через(1).дней_после(через(3).месяца_после(процедура.Дата_результативной_части));
				foreach (var собрание in собрания_в_3_мес_до_настоящего_момента)
				{
					if (собрание.Проведено)
					{
						desit_date = через(3).месяца_после(собрание.Дата);
						the_meeting_has_been_held_first = true;
					}
					else if (собрание.Дата > настоящий_момент)
					{
						собрание_позже_настоящего_момента = собрание;
						just_plan = false;
						break;
					}
				}

				// A held meeting at M and no future one gives a Провести task at M+3 months if
				// that is before the end date. If the date falls on or after the end date, or a
				// future unheld meeting was found, the Провести task instead takes the remembered
				// meeting's date, but only when no held meeting was seen in the window.
				if (just_plan && desit_date < процедура.Дата_окончания)
				{
					Запланировать(typeof(Собрание_кредиторов.Провести), "creditorAssembly", desit_date);
				}
				else if (собрания_в_3_мес_до_настоящего_момента != null)
				{
					//если не проведено собрание кредиторов то запланировать на дату последнего
					if (!the_meeting_has_been_held_first && собрание_позже_настоящего_момента != null)
					{
						Запланировать(typeof(Собрание_кредиторов.Провести), "creditorAssembly", собрание_позже_настоящего_момента.Дата);
					}
				}

				// A meeting picked by the loop is unheld, so this block can only act on the
				// fallback last meeting, and only if it was held: an АС report is then due 5
				// working days after it, appearing from 14 days before.
				var собрание_назначено_наступило_или_оно_последнее = собрание_позже_настоящего_момента;
				if (собрание_назначено_наступило_или_оно_последнее != null
					&& собрание_назначено_наступило_или_оно_последнее.Проведено)
				{
					var срок_фиксирования_промежуточных_результатов_собрания_кредиторов =
						через(5).рабочих_дней_после(собрание_назначено_наступило_или_оно_последнее.Дата);
					if (TimeProvider.Now
						>= за(14).дней_до(срок_фиксирования_промежуточных_результатов_собрания_кредиторов))
					{
						var задача_фиксации_на_ас = дела
							.Задача_решена(
								сформулировать(typeof(Собрание_кредиторов.Отчитаться_в_АС), "AC",
							Для(собрание_назначено_наступило_или_оно_последнее),
							срок_фиксирования_промежуточных_результатов_собрания_кредиторов
								)
							);
						// Replanned when no solution is found or the found solution carries a
						// different deadline.
						if (задача_фиксации_на_ас == null ||
							задача_фиксации_на_ас.К_сроку != срок_фиксирования_промежуточных_результатов_собрания_кредиторов)
						{
							Запланировать(
								typeof(Собрание_кредиторов.Отчитаться_в_АС), "Отчитаться_в_АС_о_деятельности",
								Для(собрание_назначено_наступило_или_оно_последнее),
							срок_фиксирования_промежуточных_результатов_собрания_кредиторов
							);
						}
					}
				}

				// With no analysis on file, the analysis is due 6 working days before the first
				// meeting дела returns.
				if (дела.ВсеАнализы(процедура.ID).LastOrDefault() == null)
				{
					var собрание_позже_настоящего_момента_завел = дела.ВсеСобрания(процедура.ID).FirstOrDefault();
					if (собрание_позже_настоящего_момента_завел != null)
					{
						var крайний_срок_проведения_анализа = за(6).рабочих_дней_до(собрание_позже_настоящего_момента_завел.Дата);
						var задача__проведения_финанализа = сформулировать(typeof(Провести_финансовый_анализ), "finAnalysis", крайний_срок_проведения_анализа);
						if (дела.Задача_решена(задача__проведения_финанализа) == null)
							Запланировать(задача__проведения_финанализа);
					}
				}
				// The latest meeting in the window also gets notice or results planning.
				if (собрания_в_3_мес_до_настоящего_момента.Any())
				{
					var default_meeting = собрания_в_3_мес_до_настоящего_момента.Last();
					Запланировать_собрание_кредиторов(default_meeting);
				}
			}
		}

		/// <summary>
		/// Н plans both introduction publications, the results publication, initial queries from
		/// the start date, bank requests and claim reviews with objections due 45 days after the
		/// publication, then the meeting and report steps.
		/// </summary>
		void Запланировать_Наблюдение()
		{
			Запланировать_объявление_в_ЕФРСБ_о_введении_процедуры();
			Запланировать_публикацию_в_СМИ___о_введении_процедуры();
			Запланировать_публикацию_в_СМИ_о_результатах_процедуры();
			//задачи_согласно_определению_арбитражного_суда_о_введении_процедуры
			Запланировать_начальные_запросы_уведомления(через(5).рабочих_дней_после(процедура.Дата_начала),
				Шаблон.В_Администрацию,
				Шаблон.В_Ростехнадзор,
				Шаблон.В_Росавиацию,

				Шаблон.В_Роспатент,
				Шаблон.В_ГИБДД,
				Шаблон.В_ГИМС,
				Шаблон.В_Гостехнадзор,

				Шаблон.В_ИФНС,
				Шаблон.В_СФР,
				Шаблон.В_Росимущество,
				Шаблон.В_Росреестр,
				Шаблон.В_ССП,
				Шаблон.Руководителю,
				Шаблон.В_ЕГРН,
				Шаблон.В_БТИ
			);

			Запланировать_запросы_в_банки();
			Запланировать_задачи_по_кредиторам((Публикация публикация_в_СМИ, Требование требование) => через(45).дней_после(публикация_в_СМИ.Дата));

			// Without any meeting, a Назначить task is due 26 days before the court hearing, or
			// before the end date when no hearing is set, and only if claims with the flag true
			// exist.
			var собрание_кредиторов_позже = дела.ПоследнееСобрание(процедура.ID);
			if (собрание_кредиторов_позже == null)
            {
				//если собрания ещё нет и требования есть
				if (дела.ВсеТребования(процедура.ID, true).Any())
					Запланировать(typeof(Собрание_кредиторов.Назначить), "creditorAssembly", за(26).дней_до(процедура.Дата_судебного_заседания != default(DateTime) ? процедура.Дата_судебного_заседания : процедура.Дата_окончания));
			}
			else
			{
				Запланировать_собрание_кредиторов(собрание_кредиторов_позже);

				// An unheld meeting also gets a Провести task on its date, and with no analysis
				// yet the analysis is due 6 working days before the meeting.
				if (!собрание_кредиторов_позже.Проведено)
				{
					//Запланируем_провести_собрание_кредиторов
					Запланировать(typeof(Собрание_кредиторов.Провести),
						"creditorAssembly",
						собрание_кредиторов_позже.Дата);
				}

				if (дела.ВсеАнализы(процедура.ID).LastOrDefault() == null)
				{
					//Запланируем__провести_финанализ
					var крайний_срок_проведения_анализа =
						за(6).рабочих_дней_до(собрание_кредиторов_позже.Дата);
					var задача_провести_финанализ = сформулировать(typeof(Провести_финансовый_анализ),
							"finAnalysis", крайний_срок_проведения_анализа);
					if (дела.Задача_решена(задача_провести_финанализ) == null) Запланировать(задача_провести_финанализ);
				}
			}

			// With no meeting, АС and СРО reports are due 5 working days before the hearing or end
			// date and appear from 14 days before; with a meeting they are due 5 working days
			// after it, limited only by Запланировать's overdue cutoff.
			if (собрание_кредиторов_позже == null)
			{
				var следующее_заседание_суда = процедура.Дата_судебного_заседания != default(DateTime) ?
					за(5).рабочих_дней_до(процедура.Дата_судебного_заседания) : за(5).рабочих_дней_до(процедура.Дата_окончания);

				if (TimeProvider.Now
					>= за(14).дней_до(следующее_заседание_суда))
				{
					var задача_фиксации_на_ас_решена =
						дела.Задача_решена(сформулировать(typeof(Собрание_кредиторов.Отчитаться_в_АС), "AC",
						Для(собрание_кредиторов_позже),
						следующее_заседание_суда));
					if (
						задача_фиксации_на_ас_решена == null)
					{
						Запланировать(
							typeof(Собрание_кредиторов.Отчитаться_в_АС), "Отчитаться_в_АС_о_деятельности",
							Для(собрание_кредиторов_позже),
						следующее_заседание_суда
						);
					}

					var задача_фиксации_на_сро = сформулировать(typeof(Отправить_отчёт_в_СРО), "CRO", следующее_заседание_суда);
					if (дела.Задача_решена(задача_фиксации_на_сро) == null)
					{
						Запланировать(задача_фиксации_на_сро);
					}
				}
			}
			else
			{
				var срок_фиксирования_промежуточных_результатов_собрания_кредиторов =
						через(5).рабочих_дней_после(собрание_кредиторов_позже.Дата);
				var задача_фиксации_на_ас_решена =
					дела.Задача_решена(сформулировать(typeof(Собрание_кредиторов.Отчитаться_в_АС), "AC",
					Для(собрание_кредиторов_позже),
					срок_фиксирования_промежуточных_результатов_собрания_кредиторов));
				if (
					задача_фиксации_на_ас_решена == null)
				{
					Запланировать(
						typeof(Собрание_кредиторов.Отчитаться_в_АС), "Отчитаться_в_АС_о_деятельности",
						Для(собрание_кредиторов_позже),
					срок_фиксирования_промежуточных_результатов_собрания_кредиторов
					);
				}

				var задача_фиксации_на_сро = сформулировать(typeof(Отправить_отчёт_в_СРО), "CRO", срок_фиксирования_промежуточных_результатов_собрания_кредиторов);
				if (дела.Задача_решена(задача_фиксации_на_сро) == null)
				{
					Запланировать(задача_фиксации_на_сро);
				}
			}
		}

		/// <summary>
		/// РИ uses its own query template list counted from the start date; card acceptance is due
		/// a day after the decision.
		/// </summary>
		void Запланировать_Реализацию_имущества()
		{
			Запланировать_объявление_в_ЕФРСБ_о_введении_процедуры();
			Запланировать_публикацию_в_СМИ___о_введении_процедуры();

			//задачи_согласно_определению_арбитражного_суда_о_введении_процедуры
			Запланировать_начальные_запросы_уведомления(через(5).рабочих_дней_после(процедура.Дата_начала),
				Шаблон.В_бюро_кред_ист,
				Шаблон.Работодателю,
				Шаблон.В_Ломбард,

				Шаблон.В_СлужбуЗанятости,
				Шаблон.В_НСИС,
				Шаблон.В_Росгвардию,
				Шаблон.В_Росавиацию,

				Шаблон.В_БТИ,
				Шаблон.В_Роспатент,
				Шаблон.В_ГИБДД,
				Шаблон.В_СФР,

				Шаблон.В_Росреестр,
				Шаблон.В_ЕГРН,
				Шаблон.Должнику,
				Шаблон.В_ГИМС,
				Шаблон.В_Гостехнадзор,
				Шаблон.В_ЗАГС,
				Шаблон.В_ИФНС,
				Шаблон.В_УВМ
			);


			var задача_принятия_карты = сформулировать(typeof(Принять_банковские_карты), "another", через(1).дней_после(процедура.Дата_результативной_части));
			// Rounds the start date up to the end of its calendar quarter: a start in month 5
			// gives the last day of month 6 in the same year. The report to creditors is due then,
			// appearing from 14 days before unless solved.
			var дата_следующего_квартала = процедура.Дата_начала;
			if (процедура.Дата_начала.Month <= 3)
			{
				дата_следующего_квартала = new DateTime(процедура.Дата_начала.Year, 3, 31);
			}
			else if (процедура.Дата_начала.Month <= 6)
			{
				дата_следующего_квартала = new DateTime(процедура.Дата_начала.Year, 6, 30);
			}
			else if (процедура.Дата_начала.Month <= 9)
			{
				дата_следующего_квартала = new DateTime(процедура.Дата_начала.Year, 9, 30);
			}
			else if (процедура.Дата_начала.Month <= 12)
			{
				дата_следующего_квартала = new DateTime(процедура.Дата_начала.Year, 12, 31);
			}
			var задача_направления_отчета = сформулировать(typeof(Направить_отчёт_кредиторам), "another", дата_следующего_квартала);
			var направление_на_заключение = дела.Задача_решена(задача_направления_отчета);
			var собрание_кредиторов_позже = дела.ВсеСобрания(процедура.ID).LastOrDefault();

			var изменить_дату_направления_на_заключении = дела.Задача_решена(задача_направления_отчета);
			if (изменить_дату_направления_на_заключении != null)
				направление_на_заключение = изменить_дату_направления_на_заключении;
			else if (TimeProvider.Now
								  >= за(14).дней_до(дата_следующего_квартала))
				Запланировать(задача_направления_отчета);

			// Bank requests are attempted only when the procedure has accounts.
			if (дела.ВсеСчета(процедура.ID).Any())
			{
				Запланировать_запросы_в_банки();
			}

			// Card blocking is due a day after acceptance was solved; until then acceptance itself
			// is planned.
			if (дела.Задача_решена(задача_принятия_карты) != null)
			{
				var решение_задачи_принятия_карты = дела.Задача_решена(задача_принятия_карты);
				Запланировать(typeof(Заблокировать_банковские_карты), "another",
									через(1).дней_после(решение_задачи_принятия_карты.ДатаРешения));
			}
			else
			{
				Запланировать(задача_принятия_карты);
			}

			// The creditor notice of introduction is due 15 days after the decision unless a
			// letter of the О_введении type exists.
			if (!дела.ВсеИсходящие(процедура.ID, Исходящее.Шаблон.О_введении.Тип).Any())
				Запланировать(typeof(Уведомить_кредиторов.О_введении_РИ), "another",
					через(15).дней_после(процедура.Дата_результативной_части));

			// The callback is ignored for РИ, so claim reviews keep the 31-day deadline and claim
			// announcements are due 5 working days after receipt.
			Запланировать_задачи_по_кредиторам((pub, claim) => claim.ДатаПолучения.AddMonths(1));

			// The latest meeting дела returns gets notice or results planning, plus a Провести
			// task on its date while unheld.
			if (собрание_кредиторов_позже != null)
            {
				Запланировать_собрание_кредиторов(собрание_кредиторов_позже);

				if (!собрание_кредиторов_позже.Проведено)
				{
					//Запланируем_провести_собрание_кредиторов
					Запланировать(
						typeof(Собрание_кредиторов.Провести),
						"creditorAssembly",
						собрание_кредиторов_позже.Дата);
				}
			}

			// Analysis is due 6 working days before that meeting only when none exists and the
			// meeting falls on or before the quarter end.
			if (дела.ВсеАнализы(процедура.ID).LastOrDefault() == null)
			{
				if (собрание_кредиторов_позже != null && собрание_кредиторов_позже.Дата <= дата_следующего_квартала)
				{
					var крайний_срок_проведения_анализа = за(6).рабочих_дней_до(собрание_кредиторов_позже.Дата);
					var задача_провести_финанализ = сформулировать(typeof(Провести_финансовый_анализ), "finAnalysis", крайний_срок_проведения_анализа);
					if (дела.Задача_решена(задача_провести_финанализ) == null) Запланировать(задача_провести_финанализ);
				}
			}

			// Valuation is due 3 months after the decision. The sale date counts from it: 4 months
			// after the start while valuation is unsolved, else one month after its solve date;
			// the sale task is due a day later and appears from 14 days before the sale date.
			var задача_оценки_имущества = сформулировать(
				typeof(Провести_оценку_имущества),
				"another",
				через(3).месяца_после(процедура.Дата_результативной_части));
			var задание_разместить_оповещение_об_оценке = дела.Задача_решена(задача_оценки_имущества);
			if (задание_разместить_оповещение_об_оценке == null)
			{
				Запланировать(задача_оценки_имущества);
			}
			var датаРазмещенияИнформации =
											(задание_разместить_оповещение_об_оценке == null)
											? (процедура.Дата_начала.AddMonths(4))
											: (через(1).месяца_после(задание_разместить_оповещение_об_оценке.ДатаРешения));
			var задачаНаРеализациюИмущества =
				сформулировать(
					typeof(Реализовать_имущество),
				"sellProperty",
				через(1).дней_после(датаРазмещенияИнформации));
			if (дела.Задача_решена(задачаНаРеализациюИмущества) == null &&
				TimeProvider.Now >= за(14).дней_до(датаРазмещенияИнформации))
				Запланировать(задачаНаРеализациюИмущества);

			// Claim payment and the АС report are due 6 working days before the hearing or end
			// date and appear from 14 days before; the report is skipped once any Отчёт_в_АС
			// letter exists.
			DateTime крайний_срок_рассмотрения_заявлений = процедура.Дата_судебного_заседания != default(DateTime) ? за(6).рабочих_дней_до(процедура.Дата_судебного_заседания)
			: за(6).рабочих_дней_до(процедура.Дата_окончания);
			var задача_погашения_требований_кредиторов = сформулировать(typeof(Погасить_требования_кредиторов), "payClaim", крайний_срок_рассмотрения_заявлений);
			if (дела.Задача_решена(задача_погашения_требований_кредиторов) == null
			&& TimeProvider.Now >= за(14).дней_до(крайний_срок_рассмотрения_заявлений))
			{
				Запланировать(задача_погашения_требований_кредиторов);
			}
			if (!Дела.ВсеИсходящие(дела, процедура, Шаблон.Отчёт_в_АС).Any() &&
				TimeProvider.Now >= за(14).дней_до(крайний_срок_рассмотрения_заявлений))
			{
				Запланировать(typeof(Отправить_в_АС_отчёт_о_РИ), "AC", крайний_срок_рассмотрения_заявлений);
			}
		}

		/// <summary>
		/// РД plans both introduction publications, a creditor notice 15 days after the decision
		/// unless an О_введении letter exists, and initial queries counted from the start date.
		/// </summary>
		void Запланировать_Реструктуризацию_долгов()
		{
			Запланировать_объявление_в_ЕФРСБ_о_введении_процедуры();
			Запланировать_публикацию_в_СМИ___о_введении_процедуры();
			var уже_направлено_уведомление_в_суд_о_введении_реструктуризации = Дела.ВсеИсходящие(дела, процедура, Исходящее.Шаблон.О_введении).Any();
			if (!уже_направлено_уведомление_в_суд_о_введении_реструктуризации)
				Запланировать(typeof(Уведомить_кредиторов.О_введении_РД), "another", через(15).дней_после(процедура.Дата_результативной_части));
			//задачи_согласно_определению_арбитражного_суда_о_введении_процедуры
			var выполнение_расчетного_баланса_готов = Запланировать_начальные_запросы_уведомления(через(5).рабочих_дней_после(процедура.Дата_начала),
				Исходящее.Шаблон.В_бюро_кред_ист,
				Шаблон.В_УВМ,
				Шаблон.В_Ломбард,
				Шаблон.В_СлужбуЗанятости,

				Шаблон.В_НСИС,
				Шаблон.В_Росгвардию,
				Шаблон.В_Росавиацию,
				Шаблон.В_БТИ,

				Шаблон.В_Роспатент,
				Шаблон.В_ГИБДД,
				Шаблон.В_ГИМС,
				Шаблон.В_Гостехнадзор,
				Шаблон.В_ЗАГС,

				Шаблон.В_ССП,
				Шаблон.В_ИФНС,
				Шаблон.В_СФР,
				Шаблон.В_Росреестр,
				Шаблон.Должнику,
				Шаблон.В_ЕГРН
			);

			// For РД the claim deadline is computed inside Запланировать_задачи_по_кредиторам as
			// 16 days after publication plus 2 months, so this callback is ignored.
			Запланировать_задачи_по_кредиторам((pub, claim) => pub.Дата.AddMonths(2).AddMonths(1));
			//периоды которые кратны 3 месяцам
			/*
			~Квартал 1: с 1 января по 31 марта.
			~Квартал 2: с 1 апреля по 30 июня.
			~Квартал третий: с 1 июля по 30 сентября.
			~Квартал четвертый: с 1 октября по 31 декабря.
			*/
			var дата_срока_ежеквартального_отчета = процедура.Дата_начала;
			// Same quarter-end rounding as for РИ; the quarterly report is planned from 14 days
			// before that date unless solved.
			if (процедура.Дата_начала.Month <= 3)
			{
				дата_срока_ежеквартального_отчета = new DateTime(процедура.Дата_начала.Year, 3, 31);
			}
			else if (процедура.Дата_начала.Month <= 6)
			{
				дата_срока_ежеквартального_отчета = new DateTime(процедура.Дата_начала.Year, 6, 30);
			}
			else if (процедура.Дата_начала.Month <= 9)
			{
				дата_срока_ежеквартального_отчета = new DateTime(процедура.Дата_начала.Year, 9, 30);
			}
			else if (процедура.Дата_начала.Month <= 12)
			{
				дата_срока_ежеквартального_отчета = new DateTime(процедура.Дата_начала.Year, 12, 31);
			}
			var задача_направления_отчета = сформулировать(typeof(Направить_отчёт_кредиторам), "another", дата_срока_ежеквартального_отчета);

			var собрание_кредиторов_позже = дела.ВсеСобрания(процедура.ID).LastOrDefault();
			var задачаРешена = дела.Задача_решена(задача_направления_отчета);
			if (задачаРешена == null)
			{
				if (TimeProvider.Now >= за(14).дней_до(дата_срока_ежеквартального_отчета))
					Запланировать(задача_направления_отчета);
			}
			// From the first publication the planned analysis date is 60 days plus 2 months after
			// it, or the latest meeting's date when one exists; the analysis is due 6 working days
			// earlier, and with a meeting it is planned without waiting for the 14-day window.
			var публикация_о_введении_процедуры = дела.ВсеПубликации(процедура.ID).FirstOrDefault();

			if (публикация_о_введении_процедуры != null)
			{
				var дата_плана_анализа = через(2).месяца_после(через(60).дней_после(публикация_о_введении_процедуры.Дата));
				var план_анализа = собрание_кредиторов_позже != null ? собрание_кредиторов_позже.Дата : дата_плана_анализа;
				var задач_провести_финансовый_анализ = сформулировать(typeof(Провести_финансовый_анализ), "finAnalysis", за(6).рабочих_дней_до(план_анализа));
				var оплата_финанализа = дела.Задача_решена(задач_провести_финансовый_анализ);
				if (оплата_финанализа == null &&
					дела.ВсеАнализы(процедура.ID).LastOrDefault() == null
					&& (TimeProvider.Now >= за(14).дней_до(задач_провести_финансовый_анализ.К_сроку) || собрание_кредиторов_позже != null))
				{
					Запланировать(задач_провести_финансовый_анализ);
				}

				// With a meeting, the DeliberateBankruptcy announcement is due 3 working days
				// after the meeting date; it is skipped if such a message was published before 8
				// working days after it.
				if (собрание_кредиторов_позже != null)
				{
					var надо_проверять_на_получение = дела.ПолучитьЕфрсбСообщение(процедура.Должник.Id, "DeliberateBankruptcy");
					var задача_о_фиктивном_банкротстве = сформулировать(typeof(Опубликовать_на_ЕФРСБ_объявление.О_признаках_фиктивного_предумышленного_банкротства),
						"elrolor", через(3).рабочих_дня_после(план_анализа));
					if ((надо_проверять_на_получение == null || надо_проверять_на_получение.PublishDate >= через(8).рабочих_дня_после(план_анализа)) &&
						дела.Задача_решена(задача_о_фиктивном_банкротстве) == null)
					{
						Запланировать(задача_о_фиктивном_банкротстве);
					}
				}
			}

			// With no meeting yet and claims with the flag true, Назначить is due 15 days before
			// publication plus 60 days plus 2 months.
			if (публикация_о_введении_процедуры != null)
			{
				var дата_собрания = собрание_кредиторов_позже == null
					? через(2).месяца_после(через(60).дней_после(публикация_о_введении_процедуры.Дата))
					: собрание_кредиторов_позже.Дата;
				if (собрание_кредиторов_позже == null && дела.ВсеТребования(процедура.ID, true).Any())
				{
					Запланировать(typeof(Собрание_кредиторов.Назначить), "creditorAssembly", за(15).дней_до(дата_собрания));
				}
			}

			// A held meeting gets an АС report 5 working days after it unless an Отчёт_в_АС letter
			// exists; an unheld one gets a Провести task on its date.
			if (собрание_кредиторов_позже != null)
			{
				Запланировать_собрание_кредиторов(собрание_кредиторов_позже);
				if (собрание_кредиторов_позже.Проведено)
				{
					if (!Дела.ВсеИсходящие(дела, процедура, Шаблон.Отчёт_в_АС).Any())
						Запланировать(typeof(Собрание_кредиторов.Отчитаться_в_АС), "AC",
							Для(собрание_кредиторов_позже), через(5).рабочих_дней_после(собрание_кредиторов_позже.Дата));
				}
				else
				{
					//Запланируем_провести_собрание_кредиторов
					Запланировать(typeof(Собрание_кредиторов.Провести), "creditorAssembly", собрание_кредиторов_позже.Дата);
				}
			}
		}
	}
}
