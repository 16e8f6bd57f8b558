namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о текущих требованиях кредиторов.
    /// </summary>
    public class СведенияОТекущихТребованияхКредиторов
    {
        /// <summary>
        /// Список текущих требований кредиторов.
        /// </summary>
        public ТекущиеТребованияОчередь[] Текущие_требования_очереди { get; set; }
    }
}
