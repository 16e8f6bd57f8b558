/*
 * Groups four values into one object: two Активы instances kept in nonCurrentAssets and
 * currentAssets, and two СведенияОСтоимости instances for a total and a pledged total. Each
 * property reads or writes its backing field directly.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class КонкурснаяМасса
    {
        private Активы nonCurrentAssets;
        private Активы currentAssets;
        private СведенияОСтоимости totalValue;
        private СведенияОСтоимости pledgedTotalValue;
        public Активы Внеоборотные_активы
        {
            get => nonCurrentAssets;
            set => nonCurrentAssets = value;
        }
        public Активы Оборотные_активы
        {
            get => currentAssets;
            set => currentAssets = value;
        }
        public Data.CS.ManagerProcedure.Report.Models.СведенияОСтоимости Итоговая_стоимость
        {
        get => totalValue;
        set => totalValue = value;
    }
        /// <summary>
        /// Nothing here derives either total from the two Активы properties, so each total is
        /// whatever was last assigned.
        /// </summary>
        public Data.CS.ManagerProcedure.Report.Models.СведенияОСтоимости Итоговая_стоимость_в_залоге
    {
        get => pledgedTotalValue;
        set => pledgedTotalValue = value;
    }
}
}
