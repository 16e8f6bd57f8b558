namespace valvinia.retp.item_groups
{
    public class ValuableItem : PersonalPropertySale
    {
        /// <summary>
        /// Address is 0 and BankDepositBox is 1; GetStorageTypeText treats every value other than
        /// Address as a deposit box.
        /// </summary>
        public enum ValuableStorageType { Address = 0, BankDepositBox = 1 }

        /// <summary>
        /// Вид имущества: драгоценности, предметы искусства...
        /// Возможные значения поля type класса ValuableItem 
        /// (согласно справочнику ЭРСБ
        /// RU.Properties.TYPE.xlsx)
        /// для обработки с помощью 
        /// GetItemTypeText
        /// </summary>
        public const string ITEM_TYPE_0 = "0";//"Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши"
        public const string ITEM_TYPE_1 = "1";//"Предметы искусства"
        public const string ITEM_TYPE_2 = "2";//"Имущество, необходимое для профессиональных занятий"
        public const string ITEM_TYPE_3 = "3";//"Иное ценное имущество"

        public ValuableStorageType storage_type { get; set; }
        /// <summary>
        /// Место нахождения: поле.
        /// </summary>
        public string storage_credit_institution { get; set; }
        /// <summary>
        /// Место нахождения: поле.
        /// </summary>
        public string storage_requisitet { get; set; }
        /// <summary>
        /// Место нахождения: поле.
        /// </summary>
        public string storage_address { get; set; }

        /// <summary>
        /// Maps the type code to the valuable's category name; codes outside "0" to "3", or null,
        /// give an empty string.
        /// </summary>
        public string GetItemTypeText()
        {
            switch (this.type)
            {
                case ITEM_TYPE_0: { return "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши"; }
                case ITEM_TYPE_1: { return "Предметы искусства"; }
                case ITEM_TYPE_2: { return "Имущество, необходимое для профессиональных занятий"; }
                case ITEM_TYPE_3: { return "Иное ценное имущество"; }
                default: { return string.Empty; }
            }
        }

        /// <summary>
        /// Any value other than Address, including an undefined number, gives the deposit box text.
        /// </summary>
        public string GetStorageTypeText()
        {
            switch (this.storage_type)
            {
                case ValuableStorageType.Address: { return "Адрес"; }
                default: { return "Банковская ячейчка"; }
            }
        }
    }
}
