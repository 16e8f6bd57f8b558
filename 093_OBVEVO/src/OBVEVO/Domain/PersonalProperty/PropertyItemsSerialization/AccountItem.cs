/*
 * Models a debtor's money item, either a bank account balance or cash on hand, read from JSON.
 * GetAccountItemFromJson builds an instance and replaces an empty balance with "0".
 * GetReportString and GetItemSubGroupText then use AccountItemSubGroup to pick the wording: 0
 * means a bank account and 1 means cash, matching the numbering of CashSubGroup. The nested
 * converter lets a bad debtorAccountId value load as Guid.Empty instead of failing the whole item.
 */
namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
    using System;
    using System.Text;

    /// <summary>
    /// Класс предмета "Денежные средства на счете в банке" или "Наличные денежные средства
    /// </summary>
    public class AccountItem : BasePropertyItem, IReportable
    {
        /// <summary>
        /// Marks an account number as a placeholder: GetReportString treats "-1" the same as an
        /// empty number and leaves it out of the text.
        /// </summary>
        public const string DEFAULT_EMPTY_VALUE_ACCOUNT_NUMBER = "-1";

        /// <summary>
        /// Тип денежных средств
        /// </summary>
        public enum CashSubGroup
        {
            /// <summary>
            /// Денежные средства на счетах в банке (СВ)
            /// </summary>
            CashInaccount,

            /// <summary>
            /// Наличные денежные средства (НДС)
            /// </summary>
            ReadyCash
        }

        /// <summary>
        /// Конструктор класса <see cref="AccountItem"/>
        /// </summary>
        public AccountItem()
        {
            // These defaults hold only when the JSON leaves a key out; a key that is present but
            // null still overwrites them during deserialization.
            this.CurrencyName = "Рубль";
            this.DateOpening = string.Empty;
            this.Balance = "0";
            this.AccountNumber = string.Empty;
            // 0 selects the bank-account branch in GetReportString and GetItemSubGroupText, so a
            // new item counts as a bank account until told otherwise.
            this.AccountItemSubGroup = 0;
        }

        /// <summary>
        /// Id группы
        /// </summary>
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }

        /// <summary>
        /// Вид валюты
        /// </summary>
        [JsonProperty("valuta")]
        public string CurrencyName { get; set; }

        /// <summary>
        /// Дата открытия счета
        /// </summary>
        [JsonProperty("date_opening")]
        public string DateOpening { get; set; }

        /// <summary>
        /// Остаток денег
        /// </summary>
        [JsonProperty("balance")]
        public string Balance { get; set; }

        /// <summary>
        /// Debtor Account Id
        /// </summary>
        [JsonProperty("debtorAccountId")]
        [JsonConverter(typeof(GuidFieldConverter))]
        public Guid DebtorAccountId { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        [JsonProperty("account_number")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// Тип средст
        /// </summary>
        [JsonProperty("vid")]
        public int AccountItemSubGroup { get; set; }

        /// <summary>
        /// Получить объект по json строке из базы или по внешней ссылке
        /// </summary>
        /// <param name="itemJson">json строка</param>
        /// <returns></returns>
        public static AccountItem GetAccountItemFromJson(string itemJson)
        {
            // The result is used without a null check, so itemJson must hold a JSON object.
            AccountItem acc = JsonConvert.DeserializeObject<AccountItem>(itemJson);

            // Handles an explicit null or "" balance, which the constructor default cannot cover,
            // so callers always get a string balance.
            if (string.IsNullOrEmpty(acc.Balance))
            {
                acc.Balance = "0";
            }

            return acc;
        }

        /// <summary>
        /// Получить строку EinsObjectPurpose для ЕИС
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            try
            {
                StringBuilder sbRepString = new StringBuilder();
                // Example: subgroup 0, AccountNumber "40817", Name "Bank", Description empty gives
                // "Счет 40817, Bank". With AccountNumber "-1" it gives "Счет, Bank".
                switch (this.AccountItemSubGroup)
                {
                    case 0:
                        sbRepString.Append("Счет");
                        if (!string.IsNullOrEmpty(this.AccountNumber) && this.AccountNumber != DEFAULT_EMPTY_VALUE_ACCOUNT_NUMBER)
                        {
                            sbRepString.Append(" ");
                            sbRepString.Append(this.AccountNumber);
                        }

                        // Each optional part is added with a ", " separator only when it is
                        // non-empty, so no stray commas appear.
                        if (!string.IsNullOrEmpty(this.Name))
                        {
                            sbRepString.Append(", ");
                            sbRepString.Append(this.Name);
                        }

                        if (!string.IsNullOrEmpty(this.Description))
                        {
                            sbRepString.Append(", ");
                            sbRepString.Append(this.Description);
                        }

                        return sbRepString.ToString();

                    // The cash branch ignores AccountNumber and Name and uses only the fixed label
                    // plus Description.
                    case 1:
                        sbRepString.Append("Наличные денежные средства");
                        if (!string.IsNullOrEmpty(this.Description))
                        {
                            sbRepString.Append(", ");
                            sbRepString.Append(this.Description);
                        }

                        return sbRepString.ToString();

                    // Any subgroup value other than 0 or 1 produces a fixed placeholder text
                    // rather than an empty string.
                    default:
                        return "Неизвестный тип денежных средств";
                }
            }
            catch (Exception)
            {
                // Any failure while building the text yields an empty string, so callers never see
                // an exception from this method.
                return string.Empty;
            }
        }

        /// <summary>
        /// Money items add nothing to the inventory report and always return an empty string.
        /// </summary>
        public string GetInventoryReportyString()
        {
            return string.Empty;
        }

        public string GetItemSubGroupText()
        {
            // Unlike GetReportString, any value other than 0 here, including unknown ones, is
            // labelled as cash.
            return this.AccountItemSubGroup == 0 ? "Денежные средства на счетах в банке" : "Наличные денежные средства";
        }

        /// <summary>
        /// Конвертер Guid, возвращающий Guid.Empty при ошибке чтения
        /// </summary>
        private class GuidFieldConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                // True for Guid and for the types Guid can be assigned to, such as object.
                return objectType.IsAssignableFrom(typeof(Guid));
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                // A value that cannot be read as a Guid, such as an empty or malformed string,
                // becomes Guid.Empty so the rest of the item still deserializes.
                try
                {
                    return serializer.Deserialize<Guid>(reader);
                }
                catch
                {
                    return Guid.Empty;
                }
            }

            /// <summary>
            /// Writing uses normal serialization, so a Guid.Empty read from bad input is written
            /// back as a zero Guid and not as the original text.
            /// </summary>
            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                serializer.Serialize(writer, value);
            }
        }
    }
}
