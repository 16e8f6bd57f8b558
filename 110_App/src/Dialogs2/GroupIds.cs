namespace Dialogs2
{
    /// <summary>
    /// Класс, содержащий Guid`ы для групп элементов описи
    /// </summary>
    public static class GroupIds
    {
        /// <summary>
        /// Группа описи "Недвижимое имущество"
        /// </summary>
        public static System.Guid ImmovableGroupId = System.Guid.Parse(App.Resources.StringTable.Bop());

        /// <summary>
        /// Группа описи "Движимое имущество"
        /// </summary>
        public static System.Guid MovableGroupId = System.Guid.Parse(App.Resources.StringTable.BoQ());
        
        /// <summary>
        /// Группа описи "Счета в кредитно-финансовых учреждениях"
        /// </summary>
        public static System.Guid AccountGroupId = System.Guid.Parse(App.Resources.StringTable.Boq());

        /// <summary>
        /// Группа описи "Акции, доли и паи хозяйственных обществ"
        /// </summary>
        public static System.Guid SharesGroupId = System.Guid.Parse(App.Resources.StringTable.BoR());

        /// <summary>
        /// Группа описи "Ценные бумаги и иные финансовые вложения"
        /// </summary>
        public static System.Guid OtherSecuritiesGroupId = System.Guid.Parse(App.Resources.StringTable.Bor());
        
        /// <summary>
        /// Группа описи "Иные ценности"
        /// </summary>
        public static System.Guid ValuableGroupId = System.Guid.Parse(App.Resources.StringTable.BoS());

        /// <summary>
        /// Группа описи "Дебиторская задолженность"
        /// </summary>
        public static System.Guid DebtorsDebtGroupId = System.Guid.Parse(App.Resources.StringTable.Bos());

        /// <summary>
        /// Группа описи "Средства, от возврата которых должник отказался"
        /// </summary>
        public static System.Guid MeansGroupId = System.Guid.Parse(App.Resources.StringTable.BoT());
    }
}
