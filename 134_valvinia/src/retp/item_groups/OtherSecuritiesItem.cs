/*
 * Adds three free-text string properties to the inherited sale record, plus two constant Russian
 * labels for security types: bonds and bills of exchange.
 */
namespace valvinia.retp.item_groups
{
    /// <summary>
    /// ЦБ кроме находящихся в документарной форме
    /// </summary>
    public class OtherSecuritiesItem : PersonalPropertySale
    {
        public const string TYPE_OF_VALUABLE_PAPER_BOND = "облигации";
        public const string TYPE_OF_VALUABLE_PAPER_BILL_OF_EXCHANGE = "векселя";

        public string total { get; set; }
        public string person_released_security { get; set; }
        public string nominal { get; set; }
    }

}
