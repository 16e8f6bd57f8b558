using System;
using System.Diagnostics;

namespace GARTARO.Data.CS.MassPayment.Model
{
    /// <summary>
    /// Data for one claim in a bulk repayment. ClaimRest and WillBeRepaid are rounded to kopecks
    /// when set, while ClaimSum is stored exactly as given.
    /// </summary>
    public class ClaimInfo
    {
        /// <summary>
        /// Идентификатор требования
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid claimId;

        /// <summary>
        /// Очередь кредитора
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int claimQueue;

        /// <summary>
        /// Оригинальная очередь кредитора
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int dbClaimQueue;

        /// <summary>
        /// Часть суммы требований
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int claimPart;

        /// <summary>
        /// Сумма требований
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal claimSum;

        /// <summary>
        /// Остаток долга у требования
        /// </summary>
        private decimal balance;

        /// <summary>
        /// Признак текущего требования
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isCurrent;

        /// <summary>
        /// Имя кредитора. Может быть пустым. Например, при выводе данных за период.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string creditorName;

        /// <summary>
        /// Признак, является ли кредитор физ. лицом.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isCreditorPhysical;

        /// <summary>
        /// Идентификатор записи в реестре заявленных требований, к которой привязано требование.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid creditorRegistryId;

        /// <summary>
        /// Признак, является ли требование совместно нажитым имуществом
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isCoOwned;

        /// <summary>
        /// Признак, является ли требование внереестровым контрактом
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isOutOfRegister;

        /// <summary>
        /// Номер группы требований из реестра (групповые требования), который образуют идентичные требования.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid? claimGroupId;

        /// <summary>
        /// ИНН кредитора
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string inn;

        /// <summary>
        /// ОГРН кредитора
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string ogrn;

        /// <summary>
        /// Банковские реквизиты
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string bankDetails;

        /// <summary>
        /// Сумма у погашения
        /// </summary>
        private decimal? willBeRepaid;

        /// <summary>
        /// Дата поступления в реестр.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? dateInVal;

        /// <summary>
        /// Дата требования
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? claimDateVal;

        public Guid ClaimId
        {
            get => claimId;
            set => claimId = value;
        }

        public int ClaimQueue
        {
            get => claimQueue;
            set => claimQueue = value;
        }

        /// <summary>
        /// ScriptIgnore keeps this out of JavaScriptSerializer output and input, so a claim read
        /// back from JSON always has 0 here.
        /// </summary>
        [System.Web.Script.Serialization.ScriptIgnore]
        public int DBClaimQueue
        {
            get => dbClaimQueue;
            set => dbClaimQueue = value;
        }

        public int ClaimPart
        {
            get => claimPart;
            set => claimPart = value;
        }

        public decimal ClaimSum
        {
            get => claimSum;
            set => claimSum = value;
        }

        /// <summary>
        /// Backed by the balance field, which always holds a value rounded to two decimal places.
        /// </summary>
        public decimal ClaimRest
        {
            get => balance;
            // Math.Round without a mode uses banker's rounding, so 10.125 becomes 10.12 and 10.135
            // becomes 10.14.
            set => balance = Math.Round(value, 2);
        }

        public bool IsCurrent
        {
            get => isCurrent;
            set => isCurrent = value;
        }

        public string CreditorName
        {
            get => creditorName;
            set => creditorName = value;
        }

        public bool IsCreditorPhysical
        {
            get => isCreditorPhysical;
            set => isCreditorPhysical = value;
        }

        public Guid CreditorRegistryId
        {
            get => creditorRegistryId;
            set => creditorRegistryId = value;
        }

        public bool IsCoOwned
        {
            get => isCoOwned;
            set => isCoOwned = value;
        }

        public bool IsOutOfRegister
        {
            get => isOutOfRegister;
            set => isOutOfRegister = value;
        }

        public Guid? ClaimGroupId
        {
            get => claimGroupId;
            set => claimGroupId = value;
        }

        public string INN
        {
            get => inn;
            set => inn = value;
        }

        public string OGRN
        {
            get => ogrn;
            set => ogrn = value;
        }

        public string BankDetails
        {
            get => bankDetails;
            set => bankDetails = value;
        }

        /// <summary>
        /// Null means no repayment amount is set and stays null rather than becoming 0.
        /// </summary>
        public decimal? WillBeRepaid
        {
            get => willBeRepaid;
            set
            {
                if (value != null)
                    willBeRepaid = Math.Round((decimal)value, 2);
                else
                    willBeRepaid = value;
            }
        }

        /// <summary>
        /// Hidden from JSON, so clients see this date only through ClaimDate.
        /// </summary>
        [System.Web.Script.Serialization.ScriptIgnore]
        public DateTime? DateInVal
        {
            get => dateInVal;
            set => dateInVal = value;
        }

        /// <summary>
        /// Hidden from JSON, so clients see this date only through ClaimDate when IsCurrent is set.
        /// </summary>
        [System.Web.Script.Serialization.ScriptIgnore]
        public DateTime? ClaimDateVal
        {
            get => claimDateVal;
            set => claimDateVal = value;
        }

        /// <summary>
        /// Read-only display text. A current claim shows ClaimDateVal and any other claim shows
        /// DateInVal. If the chosen date is null the result is null, with no fallback to the other
        /// date.
        /// </summary>
        public string ClaimDate
        {
            get
            {
                if (IsCurrent)
                {
                    if (ClaimDateVal != null)
                        return ClaimDateVal.Value.ToString("dd.MM.yyyy");
                    
                    return null;
                }

                if (DateInVal != null)
                    return DateInVal.Value.ToString("dd.MM.yyyy");

                return null;
            }
        }
    }
}
