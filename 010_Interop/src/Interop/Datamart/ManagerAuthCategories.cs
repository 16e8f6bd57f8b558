namespace Interop.Datamart
{
    /// <summary>
    /// Класс содержит варианты категории АУ на витрине данных
    /// </summary>
    public class ManagerAuthCategories
    {
        /// <summary>
        /// Категория НПФ
        /// </summary>
        public const string CUSTOMER = "customer";

        /// <summary>
        /// Категория АУ
        /// </summary>
        public const string MANAGER = "manager";
    }
}
