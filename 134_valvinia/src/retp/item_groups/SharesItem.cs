/*
 * Describes a holding in a company's capital as an extension of the inherited sale record, with
 * the company's legal form kept as a code string. GetFormIncorporationText maps that code to its
 * Russian display name. The eight code constants double as the switch labels, so adding a form
 * needs both a new constant and a new case. Properties declared here get no constructor defaults,
 * so they start null.
 */
namespace valvinia.retp.item_groups
{
    /// <summary>
    /// Акции, доли и вклады в уставном капитале
    /// </summary>
    public class SharesItem : PersonalPropertySale
    {
        /// <summary>
        /// The allowed values for form_incorporation.
        /// </summary>
        public const string FORM_INCORPORATION_TYPE_0 = "0";//"Акционерное общество";
        public const string FORM_INCORPORATION_TYPE_1 = "1";//"Публичное акционерное общество";
        public const string FORM_INCORPORATION_TYPE_2 = "2";//"Общество с ограниченной ответственностью";
        public const string FORM_INCORPORATION_TYPE_3 = "3";//"Полное товарищество";
        public const string FORM_INCORPORATION_TYPE_4 = "4";//"Товарищество на вере";
        public const string FORM_INCORPORATION_TYPE_5 = "5";//"Крестьянское (фермерское) хозяйство";
        public const string FORM_INCORPORATION_TYPE_6 = "6";//"Производственный кооператив";
        public const string FORM_INCORPORATION_TYPE_7 = "7";//"Хозяйственное партнерство";

        public string short_name { get; set; }
        /// <summary>
        /// Expected to hold one of the codes "0" to "7"; any other string is accepted but renders
        /// as empty text.
        /// </summary>
        public string form_incorporation { get; set; }
        public string proportion_stock { get; set; }
        public string proportion_portion { get; set; }
        public string capital_sum { get; set; }
        public string proportion_nominal { get; set; }
        public string inn { get; set; }

        /// <summary>
        /// Matches by exact string: "2" gives the limited-liability company name, while null, " 2"
        /// or "8" reach the default and yield an empty string.
        /// </summary>
        public string GetFormIncorporationText()
        {
            switch (this.form_incorporation)
            {
                case FORM_INCORPORATION_TYPE_0: { return "Акционерное общество"; }
                case FORM_INCORPORATION_TYPE_1: { return "Публичное акционерное общество"; }
                case FORM_INCORPORATION_TYPE_2: { return "Общество с ограниченной ответственностью"; }
                case FORM_INCORPORATION_TYPE_3: { return "Полное товарищество"; }
                case FORM_INCORPORATION_TYPE_4: { return "Товарищество на вере"; }
                case FORM_INCORPORATION_TYPE_5: { return "Крестьянское (фермерское) хозяйство"; }
                case FORM_INCORPORATION_TYPE_6: { return "Производственный кооператив"; }
                case FORM_INCORPORATION_TYPE_7: { return "Хозяйственное партнерство"; }
                default: { return string.Empty; }
            }
        }
    }
}
