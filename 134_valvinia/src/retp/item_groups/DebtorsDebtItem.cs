namespace valvinia.retp.item_groups
{
    /// <summary>
    /// Receivables owed to the debtor; the new fields start at null, false and NotPayed, as the
    /// class has no constructor of its own.
    /// </summary>
    public class DebtorsDebtItem : PersonalPropertySale
    {
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public enum AccountsReceivableStatuses
        {
            /// <summary>
            /// Unknown is -1, so the default value 0 of a new item is NotPayed, not Unknown.
            /// </summary>
            Unknown = -1,
            NotPayed = 0,
            /// <summary>
            /// The later members count up from 0: Collected 1, WrittenOff 2, Sold 3,
            /// OwnedByMortgagee 4.
            /// </summary>
            Collected,
            WrittenOff,
            Sold,
            OwnedByMortgagee
        }

        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public AccountsReceivableStatuses accounts_receivable_status { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public bool not_included { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public string inn { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public string contents_of_obligation { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public string foundation { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public string
            object_sale_date_dogovor { get; set; }

        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_БезЦеныРыночной
        /// ДебиторскаяЗадолженность
        /// </summary>
        public bool show_description { get; set; }
    }
}
