using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassPayment
{
    /// <summary>
    /// Информация о требовании в Мест. погашении
    /// </summary>
    public class MassPaymentClaimInfo
    {
        #region Fields

        /// <summary>
        /// Backing fields for properties whose setters round or whose values feed the computed
        /// ClaimDate.
        /// </summary>
        private decimal _claimRest;
        private decimal? _willBeRepaid;
        private DateTime? _dateInVal;
        private DateTime? _claimDateVal;

        #endregion

        #region Properties

        /// <summary>
        /// Id требования
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Очередь
        /// </summary>
        public int ClaimQueue { get; set; }

        /// <summary>
        /// Очередь в БД
        /// </summary>
        [JsonIgnore]
        public int DBClaimQueue { get; set; }

        /// <summary>
        /// Часть
        /// </summary>
        public int ClaimPart { get; set; }

        /// <summary>
        /// Сумма
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Остаток
        /// </summary>
        public decimal ClaimRest
        {
            get
            {
                return _claimRest;
            }

            set
            {
                // Rounded to two decimals on every assignment, so 10.005 is stored as 10 (banker's
                // rounding) and 10.006 as 10.01.
                _claimRest = Math.Round(value, 2);
            }
        }

        /// <summary>
        ///  Текущее
        /// </summary>
        public bool IsCurrent { get; set; }

        /// <summary>
        /// Наименование кредитора
        /// </summary>
        public string CreditorName { get; set; }
        /// <summary>
        /// Признак, что кредитор по требованию физ.лицо
        /// </summary>
        public bool IsCreditorPhysical { get; set; }

        /// <summary>
        /// Id кридтора в реестре
        /// </summary>
        public Guid CreditorRegistryId { get; set; }

        /// <summary>
        /// Признак обязательства
        /// </summary>
        public bool IsCoOwned { get; set; }

        /// <summary>
        /// Признак реестрового/нереестового
        /// </summary>
        public bool IsOutOfRegister { get; set; }

        /// <summary>
        /// Id группы 
        /// </summary>
        public Guid? ClaimGroupId { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        public string OGRN { get; set; }

        /// <summary>
        /// Реквизиты банка
        /// </summary>
        public string BankDetails { get; set; }

        /// <summary>
        /// Будет погашено
        /// </summary>
        public decimal? WillBeRepaid
        {
            get
            {
                return _willBeRepaid;
            }

            set
            {
                // Null passes through unchanged; a value is rounded to two decimals like
                // ClaimRest, e.g. 3.14159 becomes 3.14.
                _willBeRepaid = value.HasValue ? Math.Round(value.Value, 2) : value;
            }
        }

        /// <summary>
        /// Дата включения
        /// </summary>
        [JsonIgnore]
        public DateTime? DateInVal
        {
            get
            {
                return _dateInVal;
            }

            set
            {
                _dateInVal = value;
            }
        }

        /// <summary>
        /// Дата основания
        /// </summary>
        [JsonIgnore]
        public DateTime? ClaimDateVal
        {
            get
            {
                return _claimDateVal;
            }

            set
            {
                _claimDateVal = value;
            }
        }

        /// <summary>
        /// Дата требования
        /// </summary>
        public string ClaimDate
        {
            // Read-only and serialized as a dd.MM.yyyy string, while both source dates are
            // excluded from JSON by JsonIgnore.
            get
            {
                // Current claims show their basis date, the others their inclusion date; the
                // result is null when the chosen date is unset.
                if (IsCurrent)
                {
                    return ClaimDateVal?.ToString("dd.MM.yyyy");
                }
                else
                {
                    return DateInVal?.ToString("dd.MM.yyyy");
                }
            }
        }

        /// <summary>
        /// Признак "Не включать в Мест погашение"
        /// </summary>
        public bool DontTakeInMassRepayment { get; set; }

        /// <summary>
        /// Для текущих, Текст обязательства.
        /// </summary>
        public string Commitment { get; set; }
        #endregion
    }
}
