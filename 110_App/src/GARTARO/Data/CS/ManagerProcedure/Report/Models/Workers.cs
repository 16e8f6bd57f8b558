namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Работник.
    /// </summary>
    public class Работник
    {
        /// <summary>
        /// ФИО.
        /// </summary>
        public string ФИО { get; set; }

        /// <summary>
        /// Должность.
        /// </summary>
        public string Должность { get; set; }

        /// <summary>
        /// Дата приказа об увольнении.
        /// </summary>
        public string Дата_приказа_об_увольнении { get; set; }
    }
    
    /// <summary>
    /// Работники.
    /// </summary>
    public class Работники
    {
        /// <summary>
        /// Дата уведомления органов занитости.
        /// </summary>
        public string Дата_уведомления { get; set; }
        /// <summary>
        /// Сведения о работающих.
        /// </summary>
        public Работник[] Работающие { get; set; }
        /// <summary>
        /// Сведения об увольнении.
        /// </summary>
        public Работник[] Уволенные { get; set; }
    }
}
