/*
 * Collects three values for one report section: a СведенияОДебиторке object and two strings, for
 * property inventory and a proposal.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПроцедураВУ
    {
        private СведенияОДебиторке receivables;
        /// <summary>
        /// The inventory is free text, not a structured list. Every field stays null until it is
        /// set.
        /// </summary>
        private string propertyInventory;
        private string proposal;
        public СведенияОДебиторке Сведения_о_дебиторке
        {
        get => receivables;
        set => receivables = value;
    }
        public string Инвентаризация_имущества
    {
        get => propertyInventory;
        set => propertyInventory = value;
    }
        public string Предложение_ВУ
        {
        get => proposal;
        set => proposal = value;
    }
}
}
