/*
 * Holds one bank-account entry as text values and maps each member to a fixed Cyrillic key, so
 * Newtonsoft.Json and XmlSerializer read and write the same field names. Every property stores and
 * returns its backing field with no checks, so nulls, empty strings and malformed dates or amounts
 * pass through unchanged. The two nullable dates instead use a custom JSON converter and their own
 * property names as keys.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;
using System.Web;
using System.Xml.Serialization;

namespace App.Forms2
{
    /// <summary>
    /// XmlSerializer needs the implicit public parameterless constructor to create instances;
    /// declaring a constructor with parameters removes it unless a parameterless one is also added.
    /// </summary>
    public class AccountRecord2
    {

        private string bankName;

        private string fullBankName;

        private string shortBankName;

        private string bankAddress;

        private string accountTypeAndNumber;

        /// <summary>
        /// The balance is kept as text, not a number, so nothing here parses or rounds it and its
        /// format is whatever the source supplied.
        /// </summary>
        private string accountBalance;

        /// <summary>
        /// Dates held in string fields are unparsed text as well, unlike startDate and endDate
        /// below, which are typed DateTime values.
        /// </summary>
        private string accountOpenDate;

        private string blockClosingDate;

        private string accountActions;

        private string actionResult;

        private string reportingPeriod;

        /// <summary>
        /// Null means no date was supplied, which keeps a missing date distinct from
        /// DateTime.MinValue.
        /// </summary>
        private DateTime? startDate;

        private DateTime? endDate;

        private string incomeAmount;

        private string closureInfo;

        private bool isFlagged;

        /// <summary>
        /// The attribute strings, not the property names, are the keys on the wire. Renaming
        /// BankName changes nothing in JSON or XML, but editing the Cyrillic text stops data
        /// written with the old key from being read. JsonProperty and XmlElement carry the same
        /// text so both formats share one name.
        /// </summary>
        [JsonProperty("Наименование_банка")]
        [XmlElement("Наименование_банка")]
        public string BankName
        {
            get
            {
                return this.bankName;
            }
            set
            {
                this.bankName = value;
            }
        }

    
        [JsonProperty("Полное_наименование_банка")]
        [XmlElement("Полное_наименование_банка")]
        public string FullBankName
        {
            get
            {
                return this.fullBankName;
            }
            set
            {
                this.fullBankName = value;
            }
        }
        [JsonProperty("Сокр_наименование_банка")]
        [XmlElement("Сокр_наименование_банка")]
        public string ShortBankName
        {
            get
            {
                return this.shortBankName;
            }
            set
            {               
                this.shortBankName = value;
            }
        }


        [JsonProperty("Адрес_банка")]
        [XmlElement("Адрес_банка")]
        public string BankAddress
        {
            get
            {
                return this.bankAddress;
            }
            set
            {
                this.bankAddress = value;
            }
        }

        [JsonProperty("Тип_и_номер_счета")]
        [XmlElement("Тип_и_номер_счета")]
        public string AccountTypeAndNumber
        {
            get
            {
                return this.accountTypeAndNumber;
            }
            set
            {
                this.accountTypeAndNumber = value;
            }
        }
        [JsonProperty("Остаток_на_счете")]
        [XmlElement("Остаток_на_счете")]
        public string AccountBalance
        {
            get
            {
                return this.accountBalance;
            }
            set
            {
                this.accountBalance = value;
            }
        }

        [JsonProperty("Дата_открытия_счета")]
        [XmlElement("Дата_открытия_счета")]
        public string AccountOpenDate
        {
            get
            {
                return this.accountOpenDate;
            }
            set
            {
                this.accountOpenDate = value;
            }
        }

        [JsonProperty("Дата_закрытия_блокировки_счета")]
        [XmlElement("Дата_закрытия_блокировки_счета")]
        public string BlockClosingDate
        {
            get
            {
                return this.blockClosingDate;
            }
            set
            {
                this.blockClosingDate = value;
            }
        }


        [JsonProperty("Действия_по_счету")]
        [XmlElement("Действия_по_счету")]
        public string AccountActions
        {
            get
            {
                return this.accountActions;
            }
            set
            {
                this.accountActions = value;
            }
        }

        [JsonProperty("Результат_действий")]
        [XmlElement("Результат_действий")]
        public string ActionResult
        {
            get
            {
                return this.actionResult;
            }
            set
            {
                this.actionResult = value;
            }
        }

        [JsonProperty("Отчётный_период")]
        [XmlElement("Отчётный_период")]
        public string ReportingPeriod
        {
            get
            {
                return this.reportingPeriod;
            }
            set
            {
                this.reportingPeriod = value;
            }
        }

        /// <summary>
        /// With no JsonProperty the JSON key is the property name StartDate, and with no XmlElement
        /// the XML element is also StartDate; DateConverter shapes only the JSON form, since
        /// XmlSerializer ignores Newtonsoft attributes.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? StartDate
        {
            get
            {
                return this.startDate;
            }
            set
            {
                this.startDate = value;
            }
        }

        /// <summary>
        /// Follows the same rules as StartDate. Nothing checks that it falls after StartDate, so an
        /// inverted range is stored as given.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? EndDate
        {
            get
            {
                return this.endDate;
            }
            set
            {
                this.endDate = value;
            }
        }

        [JsonProperty("Сумма_доходов")]
        [XmlElement("Сумма_доходов")]
        public string IncomeAmount
        {
            get
            {
                return this.incomeAmount;
            }
            set
            {
                this.incomeAmount = value;
            }
        }

        [JsonProperty("Информация_о_закрытии")]
        [XmlElement("Информация_о_закрытии")]
        public string ClosureInfo
        {
            get
            {
                return this.closureInfo;
            }
            set
            {
                this.closureInfo = value;
            }
        }

        /// <summary>
        /// Excluded from both JSON and XML, so after a serialize and deserialize round trip the
        /// flag is false again; it carries in-memory state only.
        /// </summary>
        [JsonIgnore]
        [XmlIgnore]
        public bool IsFlagged
        {
            get
            {
                return this.isFlagged;
            }
            set
            {
                this.isFlagged = value;
            }
        }
    }
}
