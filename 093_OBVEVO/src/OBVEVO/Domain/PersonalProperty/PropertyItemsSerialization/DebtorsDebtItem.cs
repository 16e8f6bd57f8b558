/*
 * Holds one item of a debtor's receivable debt that is being sold, read from and written to JSON
 * through Newtonsoft attributes that bind each property to a snake_case key. The payment status
 * goes through a nested converter that writes the enum as its integer in string form and writes
 * Unknown as JSON null. GetReportString builds a single comma-separated sentence for the report.
 * It uses Price, Name, INN, ContentOfObligation and Foundation, and Description only when
 * IsDescriptionVisible is set, skipping each part that is null or empty.
 */
using Newtonsoft.Json;
using System;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Элемент с информацией о дебиторской задолженности-имуществе должника по внесению средств в уставный капитал юр. лица
    /// </summary>
    public class DebtorsDebtItem : PersonalPropertySale, PropertyItemInterface.IReportable
    {
        #region Поле "Статус платежа по дебиторской задолженности"
        /// <summary>
        /// Backing field for the payment status; it holds default(AccountsReceivableStatuses) until
        /// set or deserialized, and its JSON form is produced only by the nested converter named in
        /// the attribute below.
        /// </summary>
        private AccountsReceivableStatuses accountsReceivableStatus;
        
        
        /// <summary>
        /// Статус платежа по дебиторской задолженности
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("accounts_receivable_status")]
        [JsonConverter(typeof(AccountsReceivableStatusesJsonConverterNew))]
        public AccountsReceivableStatuses AccountsReceivableStatus
        {
            get
            {
                return accountsReceivableStatus;
            }
            set
            {
                accountsReceivableStatus = value;
            }
        }
        #endregion


        #region Поле "Признак того, что дебитор не включен в сводную бухгалтерскую отчетность должника"
        private bool notIncluded;
        /// <summary>
        /// Признак того, что дебитор не включен в сводную бухгалтерскую отчетность должника
        /// </summary>
        [Newtonsoft.Json.JsonProperty("not_included")]
        public bool NotIncluded
        {
            get
            {
                return notIncluded;
            }
            set
            {
                notIncluded = value;
            }
        }
        #endregion


        #region Поле "ИНН"
        private string iNN;
        /// <summary>
        /// ИНН
        /// </summary>
        [Newtonsoft.Json.JsonProperty("inn")]
        public string INN
        {
            get
            {
                return iNN;
            }
            set
            {
                iNN = value;
            }
        }
        #endregion


        #region Поле "Содержание обязательства"
        private string contentOfObligation;
        /// <summary>
        /// Содержание обязательства
        /// </summary>
        [Newtonsoft.Json.JsonProperty("contents_of_obligation")]
        public string ContentOfObligation
        {
            get
            {
                return contentOfObligation;
            }
            set
            {
                contentOfObligation = value;
            }
        }
        #endregion


        #region Поле "Основание возникновения"
        private string foundation;

        /// <summary>
        /// Основание возникновения, номер и дата договора или иного документа
        /// </summary>
        [Newtonsoft.Json.JsonProperty("foundation")]
        public string Foundation
        {
            get
            {
                return 
                    foundation;
            }
            set
            {
                foundation =
                    value;
            }
        }
       #endregion


        #region Поле "Предъявлено ли заявление кредитора к включению в реестр требований кредиторов (да/нет)"
        /// <summary>
        /// Bound to the JSON key object_not_sale rather than to a key derived from the property
        /// name, so any data exchanged for this flag must use that key.
        /// </summary>
        private bool isCreditorClaimMade;

        /// <summary>
        /// Предъявлено ли заявление кредитора к включению в реестр требований кредиторов (да/нет)
        /// </summary>
        [Newtonsoft.Json.JsonProperty("object_not_sale")]
        public bool IsCreditorClaimMade
        {
            get
            {
                return isCreditorClaimMade;
            }
            set
            {
                isCreditorClaimMade =
                    value;
            }
        }
        #endregion


        #region Поле "Дата договора или иного документа"
        /// <summary>
        /// The contract date is kept as free text with no parsing or format check, and
        /// GetReportString does not read it.
        /// </summary>
        private string objectSaleDateDogovor;

        /// <summary>
        /// Дата договора или иного документа
        /// </summary>
        [Newtonsoft.Json.JsonProperty("object_sale_date_dogovor")]
        public string ObjectSaleDateDogovor
        {
            get
            {
                return
                    objectSaleDateDogovor;
            }
            set
            {
                objectSaleDateDogovor =
                    value;
            }
        }
        #endregion

        #region Поле "Описание"
        /// <summary>
        /// This flag alone decides whether Description reaches the report string; when it is false
        /// a filled description is still dropped.
        /// </summary>
        private bool isDescriptionVisible;

        /// <summary>
        /// Значение, которое указывает, что описание предмета торгов отображается при составлении отчета
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("show_description")]
        public bool IsDescriptionVisible
        {
            get
            {
                return isDescriptionVisible;
            }
            set
            {
                isDescriptionVisible =
                    value;
            }
        }
        #endregion 

        /// <summary>
        /// Формат сохранения информации о элементе дебиторской задолженности в отчете при составлении электронного документа по Приложению №24
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            // The builder starts with a fixed label, so the result is never empty even when every
            // field is blank, and each later part can safely begin with ", ".
            StringBuilder reportString = new StringBuilder();
            reportString.Append("Дебиторская задолженность");
            // Price is read once into a local. For example, Price "1500", Name "A" and the rest
            // empty give "Дебиторская задолженность в размере 1500 руб., дебитор: A".
            string price = Price;
            if (!string.IsNullOrEmpty(price))
            {
                reportString.Append(" в размере " + price + " руб.");
            }

            if (!string.IsNullOrEmpty(Name))
            {
                reportString.Append(", дебитор: " + Name);
            }


            // Each optional part is tested with IsNullOrEmpty, so a null and an empty string both
            // leave the part out together with its label.
            if (!string.IsNullOrEmpty(INN))
            {
                reportString.Append(", ИНН: " + INN);
            }

            if (!string.IsNullOrEmpty(ContentOfObligation))
            {
                reportString.Append(", содержание обязательства: " + ContentOfObligation);
            }


            if (!string.IsNullOrEmpty(Foundation))
            {
                reportString.Append(", основание возникновения: " + Foundation);
            }


            // Both conditions must hold: a visible but empty description adds nothing, and a
            // filled but hidden one is skipped.
            if (IsDescriptionVisible && !string.IsNullOrEmpty(Description))
            {
                reportString.Append(", " + Description);
            }
            return reportString.ToString();
        }

        #region Конвертер из строки в AccountsReceivableStatuses (из int в enum)
        /// <summary>
        /// CanConvert returns true for any type, so the converter depends on being attached through
        /// the JsonConverter attribute on AccountsReceivableStatus and not registered globally.
        /// </summary>
        private class AccountsReceivableStatusesJsonConverterNew : Newtonsoft.Json.JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                return true;
            }
            public override object ReadJson(Newtonsoft.Json.JsonReader reader, Type objectType, object existingValue, Newtonsoft.Json.JsonSerializer serializer)
            {
                // A JSON null gives a null reader.Value, so value is null here and the parse below
                // fails.
                string value = reader.Value?.ToString();
                int intValue = -1;
                // The TryParse result is not checked, and on failure it sets intValue to 0, so the
                // -1 start value never survives. "7" yields 7, while null or "abc" yields 0, and
                // the returned object is a boxed int.
                int.TryParse(value, out intValue);
                return intValue;
            }
            public override void WriteJson(Newtonsoft.Json.JsonWriter writer, object value, Newtonsoft.Json.JsonSerializer serializer)
            {
                // An enum value is written as the text of its integer, so a member whose value is
                // 3 appears in JSON as the string "3", not the number 3.
                if (value is AccountsReceivableStatuses)
                {
                    AccountsReceivableStatuses enumValue = (AccountsReceivableStatuses)value;
                    if (enumValue != AccountsReceivableStatuses.Unknown)
                    {
                        int intValue = (int)enumValue;
                        serializer.Serialize(writer, intValue.ToString());
                        return;
                    }
                    else
                    {
                        // Unknown is written as JSON null instead of its integer.
                        serializer.Serialize(writer, null);
                        return;
                    }
                }

                // -1 is treated as "no value" when a plain int arrives instead of the enum, and it
                // is written as null just like Unknown.
                int nullIntValue = -1;
                if (value is int)
                {
                    int intValue = (int)value;
                    if(intValue != nullIntValue)
                    {
                        serializer.Serialize(writer, intValue.ToString());
                    }
                    else
                    {
                        serializer.Serialize(writer, null);
                    }
                }
                else
                {
                    // Any other type, including a null value, is written as JSON null.
                    serializer.Serialize(writer, null);
                }
            }
        }
        #endregion
    }
}
