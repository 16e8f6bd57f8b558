using System;

namespace valvinia.retp.item_groups
{
    /// <summary>
    /// A bank account or cash entry; vid chooses between money in an account and cash on hand.
    /// </summary>
    public class AccountItem : BasePropertyItem
    {
        /// <summary>
        /// The allowed vid values.
        /// </summary>
        public enum CashSubGroup { CashInaccount = 0, ReadyCash };
        public Guid groupId { get; set; }
        /// <summary>
        /// The item's valuta.
        /// </summary>
        public string valuta { get; set; }
        /// <summary>
        /// The item's date_opening.
        /// </summary>
        public string date_opening { get; set; }
        /// <summary>
        /// The item's balance.
        /// </summary>
        public string balance { get; set; }
        /// <summary>
        /// The item's debtor account id.
        /// </summary>
        public Guid debtorAccountId { get; set; }
        /// <summary>
        /// The item's account number. Имеет значение -1, если
        /// не указан.
        /// </summary>
        public string account_number { get; set; }
        /// <summary>
        /// The item's vid.
        /// 0 - обычный счет,
        /// 1 - основные (преобладающие) средства
        /// </summary>
        public int vid { get; set; }

        /// <summary>
        /// Deserializes one account item from JSON; a missing or empty balance becomes "0", so
        /// balance is never empty afterwards.
        /// </summary>
        public static AccountItem GetAccountItemFromJson(string itemJson)
        {
            var js = new System.Web.Script.Serialization.JavaScriptSerializer();
            var result = js.Deserialize<AccountItem>(itemJson);
            // result is null for JSON text "null", and this line then throws
            // NullReferenceException.
            if(string.IsNullOrEmpty(result.balance))
            {
                result.balance = "0";
            }
            return result;
        }

        /// <summary>
        /// Stands for an unknown account number, yet the constructor starts account_number as an
        /// empty string, not this value.
        /// </summary>
        public const string DEFAULT_EMPTY_VALUE_ACCOUNT_NUMBER = "-1";

        public AccountItem()
        {
            this.valuta = "Рубль";
            this.date_opening = string.Empty;
            this.balance = "0";
            this.account_number = string.Empty;
            this.vid = 0;
        }

        /// <summary>
        /// Only vid 0 means money in a bank account; every other value, including 1, counts as
        /// cash.
        /// </summary>
        public string GetItemSubGroupText()
        {
            if (this.vid == 0) return "Денежные средства на счетах в банке";
            return "Наличные денежные средства";
        }
    }
}
