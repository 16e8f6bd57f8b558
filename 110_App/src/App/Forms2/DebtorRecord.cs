/*
 * Declares data-carrying classes across two namespaces, and almost all of them are only public
 * properties. Several are nested: ReceiptGroup holds Document2 arrays, ClaimBatch holds a Claim2
 * array, and EntryList holds LineItem objects that each carry an Option. Only Outcome contains
 * logic. Its two factories build an instance with null texts and an empty DebtorDetails, then
 * ApplyResult maps enum values from a Результаты object onto strings from StringTable.
 * CreateFromId first loads that object through AnalysisResultsStore on the shared
 * DbConnectionManager.Connection, while CreateFromResult takes one the caller already has.
 */
using System;
using System.Collections.Generic;
using App.Data4;
using App.Resources;
using BankCards;
using Newtonsoft.Json;
using Persistence;
using Reports2;
using OBVEVO.Domain.FA;

namespace App.Forms2
{
    /// <summary>
    /// Flat string fields with no validation or defaults, so any of them may be null after
    /// construction or deserialization.
    /// </summary>
    public class DebtorRecord
    {
        public string должник { get; set; }

        public string кредиторы { get; set; }

        public string требования_кредиторов { get; set; }

        public string включенные_требования { get; set; }

        public string погашенные_требования { get; set; }

        public string имущество { get; set; }
    }

    public class Document2
    {
        public string guid_должника { get; set; }

        public string местоположение { get; set; }

        public string введенные { get; set; }
    }

    /// <summary>
    /// Creditor and attachment lists reuse Document2, so both arrays share one element shape and
    /// may be null if never assigned.
    /// </summary>
    public class ReceiptGroup
    {
        public string Guid_судебного_акта { get; set; }

        public Document2[] кредиторы { get; set; }

        public Document2[] Attachments { get; set; }
    }

    public class Notice
    {
        public string guid_должника { get; set; }

        public string местоположение { get; set; }

        public string коды { get; set; }
    }

    public class Claim2
    {
        public int id_архива { get; set; }

        public string вид_судебного_акта { get; set; }

        public string бин { get; set; }

        public string наименование { get; set; }

        public string номер { get; set; }

        public string Note { get; set; }
    }

    /// <summary>
    /// The array of Claim2 entries has no size limit and is null until assigned.
    /// </summary>
    public class ClaimBatch
    {
        public Claim2[] судебные_акты { get; set; }

        public string Header {  get; set; }
    }
}

namespace App.Browser
{
    public class DeliveryRecord : ContactRecord
    {
        private DateTime? _дата;
        /// <summary>
        /// Newtonsoft.Json reads and writes this property through DateConverter instead of its
        /// default date handling, and the getter and setter pass values straight through the
        /// nullable _дата field.
        /// </summary>
        [JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        public DateTime? DeliveredOn { get { return _дата; } set { _дата = value; } }
    }
}

namespace App.Forms2
{
    public class Applicant
    {
        public string должник { set; get; }

        public string имя { set; get; }

        public string судья { set; get; }

        public string арбитражный_управляющий { set; get; }

        public string мсро { get; set; }

        public string трудовой_договор { get; set; }

        public string учредительный_документ { get; set; }

        public string кредитор { get; set; }

        public AddressInfo Guarantor { get; set; }
    }
    /// <summary>
    /// Holds display texts derived from analysis results, with Resolution's Surname and Patronymic
    /// used to carry the procedure and funding-source texts that ApplyResult writes.
    /// </summary>
    public class Outcome
    {
        public string средства { set; get; }

        public string восстановления { set; get; }

        public DebtorDetails Resolution { set; get; }

        /// <summary>
        /// Создаёт результат процедуры по guid дела.
        /// </summary>
        /// <param name="guid_дела">Guid дела.</param>
        /// <returns>Результат процедуры.</returns>
        public static Outcome CreateFromId(Guid guid_дела)
        {
            // The explicit nulls and the fresh DebtorDetails mean any case that no switch in
            // ApplyResult matches leaves that text null, while later writes to Resolution never
            // meet a null object.
            Outcome konk = new Outcome();
            konk.средства = null;
            konk.восстановления = null;
            konk.Resolution = new DebtorDetails();
            konk.Resolution.Surname = null;
            konk.Resolution.Patronymic = null;
            // If no results are found for the case id, the null check below skips mapping and an
            // all-null Outcome is returned.
            Результаты res = AnalysisResultsStore.LoadResults(DbConnectionManager.Connection, guid_дела);
            if (res != null)
                Outcome.ApplyResult(res, konk);
            return konk;
        }
        /// <summary>
        /// Создаёт результат процедуры на основе результатов анализа.
        /// </summary>
        /// <param name="res">Результаты анализа.</param>
        /// <returns>Результат процедуры.</returns>
        public static Outcome CreateFromResult(Результаты res)
        {
            // Uses the same defaults as CreateFromId, so both factories give the same shape when
            // no results are available.
            Outcome konkResult = new Outcome();
            konkResult.средства = null;
            konkResult.восстановления = null;
            konkResult.Resolution = new DebtorDetails();
            konkResult.Resolution.Surname = null;
            konkResult.Resolution.Patronymic = null;
            if (res != null)
                Outcome.ApplyResult(res, konkResult);
            return konkResult;
        }
        /// <summary>
        /// Переносит результаты анализа в результат процедуры.
        /// </summary>
        /// <param name="par">Результаты анализа.</param>
        /// <param name="dto">Результат процедуры.</param>
        public static void ApplyResult(Результаты par, Outcome dto)
        {
            // par must be non-null and dto.Resolution must exist before the procedure or source
            // branches write to it, which the factories ensure. Only Достаточно and Недостаточно
            // produce text here, and any other value leaves средства unchanged.
            switch (par.средств)
            {
                case OBVEVO.Domain.FA.Средств.Достаточно:
                    dto.средства = StringTable.SufficientFundsText();
                    break;
                case OBVEVO.Domain.FA.Средств.Недостаточно:
                    dto.средства = StringTable.InsufficientFundsText();
                    break;
            }

            // As with funds, only Возможно and Невозможно set a text, and any other value keeps
            // the previous восстановления.
            switch (par.восстановить)
            {
                case OBVEVO.Domain.FA.Восстановить.Возможно:
                    dto.восстановления = StringTable.RecoveryPossibleText();
                    break;
                case OBVEVO.Domain.FA.Восстановить.Невозможно:
                    dto.восстановления = StringTable.RecoveryImpossibleText();
                    break;
            }

            // The procedure type is mapped only when ходатайствовать is О_переходе_к_процедуре.
            // For example, a different ходатайствовать with перейти_к set to КП leaves Surname
            // null in a factory-built Outcome.
            if (par.ходатайствовать == OBVEVO.Domain.FA.Ходатайствовать.О_переходе_к_процедуре)
                switch (par.перейти_к)
                {
                    case OBVEVO.Domain.FA.Тип_процедуры.Н:
                        dto.Resolution.Surname = StringTable.CachedString953();
                        break;
                    case OBVEVO.Domain.FA.Тип_процедуры.ВУ:
                        dto.Resolution.Surname = StringTable.CachedString954();
                        break;
                    case OBVEVO.Domain.FA.Тип_процедуры.КП:
                        dto.Resolution.Surname = StringTable.CachedString952();
                        break;
                    case OBVEVO.Domain.FA.Тип_процедуры.РД:
                        dto.Resolution.Surname = StringTable.CachedString955();
                        break;
                    case OBVEVO.Domain.FA.Тип_процедуры.РИ:
                        dto.Resolution.Surname = StringTable.CachedString956();
                        break;
                }

            // Средства_должника yields a fixed text, while Не_средства_должника copies the
            // free-text другой_источник as is, so Patronymic can still be null when that field is
            // empty.
            switch (par.источник)
            {
                case OBVEVO.Domain.FA.Источник.Средства_должника:
                    dto.Resolution.Patronymic = StringTable.DebtorFundsText();
                    break;
                case OBVEVO.Domain.FA.Источник.Не_средства_должника:
                    dto.Resolution.Patronymic = par.другой_источник;
                    break;
            }
        }
    }
    public class Agreement
    {
        public ReportBinding Фо { get; set; }

        public PlanDetails Decision { get; set; }

        public PlanExtendedDetails Counterparty { get; set; }
    }

    public class BankList
    {
        public Invoice[] участники { set; get; }
        public string операции_идентификаторы { set; get; }
        public string Code { set; get; }
    }

    public class EntryList
    {
        /// <summary>
        /// Unlike the array-based classes here, this is a List, so callers can add items but must
        /// assign it first because nothing initializes it.
        /// </summary>
        public List<LineItem> результаты { set; get; }

        public string операции_идентификаторы { set; get; }
        public string Note { set; get; }
    }

    public class LineItem
    {
        public string Ид { set; get; }

        /// <summary>
        /// Nullable so that an absent amount stays distinct from a zero payment.
        /// </summary>
        public decimal? размер_платежа { set; get; }

        /// <summary>
        /// The payment date is kept as text, and nothing here parses or checks its format.
        /// </summary>
        public string дата_платежа { set; get; }

        public string источник { set; get; }

        public string другой_источник { set; get; }
        /// <summary>
        /// A LineItem created directly has a null Detail. Only Option's own constructor supplies
        /// defaults.
        /// </summary>
        public Option Detail { set; get; }

        public string Code { set; get; }

        public bool IsActive { set; get; }
    }
    public class Option
    {
        public bool смерть { set; get; }

        public string свидетельство { set; get; }

        public string дата { set; get; }

        public string Label { set; get; }

        /// <summary>
        /// Sets non-null defaults so a new Option never exposes null strings. Newtonsoft.Json calls
        /// this parameterless constructor, so any property missing from the JSON keeps these
        /// values.
        /// </summary>
        public Option()
        {
            смерть = false;
            свидетельство = string.Empty;
            дата = string.Empty;
            Label = string.Empty;
        }
    }
     public class AttachmentBatch
    {
        public ResultEntry[] результаты { set; get; }
    }

    public class ContactPair
    {
        public Measurements назначения { get; set; }

        public Measurements перспективы { get; set; }
    }

    /// <summary>
    /// Both measurement sets are optional types and are left null unless assigned.
    /// </summary>
    public class AccountRecord
    {
        public string идентификатор { set; get; }

        public OptionalMeasurements общая { set; get; }

        public OptionalMeasurements Secondary { set; get; }
    }

    public class PaymentSet
    {
        public CustomerInfo[] участники { set; get; }

        public string Description { set; get; }
    }
    public class ScheduleSet
    {
        public Citizen[] citizens { set; get; }
    }
}
