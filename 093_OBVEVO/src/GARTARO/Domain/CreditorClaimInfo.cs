using System;
using OBVEVO.Domain.Creditor;

namespace GARTARO.Domain
{
    /// <summary>
    /// Инфомационная структура для работы сервиса реестра требований кредиторов
    /// с формой очереди, дата включения в реестр и дата исключения из реестра
    /// взяты из кредиторских процессов для запросов страниц нет соответственно в сервисе ..
    /// </summary>
    public class CreditorClaimInfo
    {
        /// <summary>
        /// код попадания записи в реестр домейн из базы из CreditorClaimInfo:
        /// ClaimId - код записи
        /// </summary>
        public Guid ClaimId { set; get; }

        /// <summary>
        /// информация о кредиторе
        /// </summary>
        public CreditorInfo Creditor { set; get; }

        /// <summary>
        /// 1 - очередность
        /// 2 - очередность
        /// 3 - очередность
        /// 4 - очередность
        /// 5 - очередность
        /// </summary>
        public Nullable<int> Queue { set; get; }
        /// <summary>
        /// код части реестра
        /// </summary>
        public Nullable<int> Part { set; get; }
        /// <summary>
        /// дата включения требования кредитора в реестр
        /// Date - дата реестра
        /// </summary>
        public Nullable<DateTime> DateIn { set; get; }
        /// <summary>
        /// основание включения
        /// Reason - основания включения в реестр
        /// </summary>
        public string Reason { set; get; }
        /// <summary>
        /// дата исключения из реестра
        /// ExcludeDate - дата исключения из реестра
        /// </summary>
        public Nullable<DateTime> ExcludeDate { set; get; }
        /// <summary>
        /// основание исключения
        /// ExludeReason - основания исключения из реестра
        /// </summary>
        public string ExcludeReason { set; get; }
        /// <summary>
        /// дата вставки в реестр
        /// </summary>
        public Nullable<DateTime> ClaimDate { set; get; }
        /// <summary>
        /// сумма для вставки в реестр, она же сумма иска на нее переставляется, на вкладке вход тип документа - рассмотренные претензии
        /// Sum- сумма в рубле
        /// </summary>
        public decimal ClaimSum { set; get; }
        /// <summary>
        /// из таблицы CreditorClaims
        /// Данные о требовании кредитора DocumentName - наименование документа
        /// </summary>
        public string DocumentName { set; get; }

        /// <summary>
        /// базовый тип
        /// DocumentType - тип документаDoc
        /// </summary>
        public Nullable<int> DocumentType { set; get; }

        /// <summary>
        /// дата документа
        /// </summary>
        public Nullable<DateTime> DocumentDate { set; get; }

        /// <summary>
        /// комментарий
        /// </summary>
        public string Commitment { set; get; }
        /// <summary>
        /// Дата заключения, поле  CreditorClaim.ContractDate – дата заключения договора PercRate - раздел конфигурации сумм процентов на кредитора  PercPeriod  - раздел конфигурации срок начисления процентов
        /// </summary>
        public Nullable<decimal> PercRate { set; get; }
        /// <summary>
        /// Paired with PercRate. The period is kept as free text, so any interest calculation has
        /// to parse it.
        /// </summary>
        public string PercPeriod { set; get; }

        /// <summary>
        /// Nullable reference to a related claim. Null means no link exists, unlike Guid.Empty,
        /// which is used elsewhere for unset non-nullable keys.
        /// </summary>
        public Nullable<Guid> ClaimRefId { set; get; }

        /// <summary>
        /// код требования в реестре
        /// </summary>
        public Guid RegistryId { set; get; }

        /// <summary>
        /// A flag set on the claim itself. Nothing in this class depends on it.
        /// </summary>
        public bool IsBuilder { set; get; }

        /// <summary>
        /// код страницы заявления в casebook
        /// </summary>
        public Nullable<Guid> CasebookDocId { set; get; }

        /// <summary>
        /// код манипура к которому привязан реестр 
        /// </summary>
        public Guid ManProcId { set; get; }
    }
}
