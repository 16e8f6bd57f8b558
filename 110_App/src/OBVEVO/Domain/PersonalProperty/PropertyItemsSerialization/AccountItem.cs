/*
 * Models the money item kind, either a bank-account balance or cash in hand, read from JSON and
 * turned into report text. GetAccountItemFromJson deserializes an item and normalizes its balance.
 * A private converter keeps a malformed debtor account id from failing the whole read. The integer
 * subgroup, matched against CashSubGroup, decides which text GetReportString and
 * GetItemSubGroupText produce. Name, Description and the other shared fields come from
 * BasePropertyItem.
 */
using System;
using System.ComponentModel;
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Вид имущества 9.7 Денежные средства на счетах в банке и прочих кредитных организациях
    /// </summary>
    public class AccountItem : BasePropertyItem, IReportable
    {
        /// <summary>
        /// Stored as integers in the "vid" field. CashInaccount is 0 and ReadyCash is 1 by
        /// declaration order, so reordering the members changes how stored JSON is read.
        /// </summary>
        public enum CashSubGroup
        {
            /// <summary>
            /// Денежные средства на счетах в банке
            /// </summary>
            CashInaccount,
            /// <summary>
            /// Наличные денежны средства
            /// </summary>
            ReadyCash
        }
        
        //9.7.1 Денежные средства на счетах в банке
        //9.7.2 Наличные денежны средства
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }
        /// <summary>
        /// Наименование валюты
        /// </summary>
        [JsonProperty("valuta")]
        public string CurrencyName { get; set; }
        /// <summary>
        /// Дата отрытия КФС
        /// </summary>
        [JsonProperty("date_opening")]
        public string DateOpening { get; set; }
        /// <summary>
        /// Форма введения Остаток
        /// </summary>
        [JsonProperty("balance")]
        public string Balance { get; set; }
        /// <summary>
        /// Идентификатор счета в перечне счетов должника
        /// </summary>
        [JsonProperty("debtorAccountId")]
        [JsonConverter(typeof(GuidConverter))]
        public Guid DebtorAccountId { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        [JsonProperty("account_number")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// Тип объекта. Есть наличные в банке и есть наличные на руках
        /// </summary>
        [JsonProperty("vid")]
        public int AccountItemSubGroup { get; set; }

        /// <summary>
        /// отлов некорректных JSON гайдов
        /// </summary>
        private class GuidConverter : JsonConverter
        {
            /// <summary>
            /// Used only through the attribute on DebtorAccountId. IsAssignableFrom(typeof(Guid))
            /// is true for Guid and for types a Guid can be assigned to, such as object.
            /// </summary>
            public override bool CanConvert(Type objectType)
            {
                return (objectType.IsAssignableFrom(typeof(Guid)));
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                try
                {
                    // A token that does not deserialize as a Guid, such as an empty or malformed
                    // string, throws. The catch turns that into Guid.Empty instead of failing the
                    // whole item.
                    return serializer.Deserialize<Guid>(reader);
                }
                catch
                {
                    return Guid.Empty;
                }
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // Writing needs no special handling and goes through normal Guid serialization.
                serializer.Serialize(writer, value);
            }
        }

        /// <summary>
        /// Deserializes one item and replaces a missing, null or empty balance with "0", the same
        /// value the constructor gives.
        /// </summary>
        public static AccountItem GetAccountItemFromJson(string itemJson)
        {
            AccountItem item = JsonConvert.DeserializeObject<AccountItem>(itemJson);


            if (string.IsNullOrEmpty(item.Balance))
            {
                item.Balance = "0";
            }

            return item;
        }

        /// <summary>
        /// Account number meaning "no number". GetReportString leaves it out of the text, just as
        /// it does an empty number.
        /// </summary>
        public const string DEFAULT_EMPTY_VALUE_ACCOUNT_NUMBER = "-1";

        /// <summary>
        /// Конструктор класса
        /// </summary>
        public AccountItem()
        {
            // Defaults kept when the JSON lacks these fields: ruble currency, zero balance and the
            // bank-account subgroup.
            CurrencyName = "Рубль";
            DateOpening = string.Empty;
            Balance = "0";
            AccountNumber = string.Empty;
            AccountItemSubGroup = (int)(CashSubGroup.CashInaccount);
        }

        /// <summary>
        /// Формирует обычную строку отчета на основе своих данных
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            try
            {
                var report = new StringBuilder();

                // For a bank account, number 12 with name N and no description gives "Счет 12, N",
                // while number -1 or empty gives "Счет, N". For cash, only the description is
                // appended. Any other subgroup value gives a fixed unknown-type text, and any
                // exception gives an empty string.
                switch (AccountItemSubGroup)
                {
                    case (int)(CashSubGroup.CashInaccount):

                        report.Append("Счет");

                        if (!string.IsNullOrEmpty(AccountNumber) && AccountNumber != DEFAULT_EMPTY_VALUE_ACCOUNT_NUMBER)
                        {
                            report.Append(" ");
                            report.Append(AccountNumber);
                        }

                        if (!string.IsNullOrEmpty(Name))
                        {
                            report.Append(", ");
                            report.Append(Name);
                        }

                        if (!string.IsNullOrEmpty(Description))
                        {
                            report.Append(", ");
                            report.Append(Description);
                        }
                        return report.ToString();

                    case (int)(CashSubGroup.ReadyCash):

                        report.Append("Наличные денежные средства");

                        if (!string.IsNullOrEmpty(Description))
                        {
                            report.Append(", ");
                            report.Append(Description);
                        }
                        return report.ToString();


                    default:
                        return "Неизвестный тип денежных средств";
                }
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Формирует строку для описи имущества
        /// </summary>
        /// <returns></returns>
        public string GetInventoryReportyString()
        {
            // Returns an empty string for every item of this kind.
            return string.Empty;
        }

        public string GetItemSubGroupText()
        {
            // Unlike GetReportString, this has no unknown branch: every value other than
            // CashInaccount, unrecognized ones included, yields the cash text.
            if (AccountItemSubGroup == (int)(CashSubGroup.CashInaccount))
            {
                return "Денежные средства на счетах в банке";
            }
            return "Наличные денежные средства";
        }
    }
}
