using System;

namespace OBVEVO.Domain.ItemList
{
    /// <summary>
    /// Информация о реализованном имуществе/праве в перечне имущества (для простого сообщения о торгах)
    /// </summary>
    public class ItemListSoldInfo
    {
        /// <summary>
        /// Наименование имущества
        /// </summary>
        public string NameItem { get; set; }
        /// <summary>
        /// Дата реализации
        /// </summary>
        public DateTime DateSold { get; set; }
        /// <summary>
        /// Номер договора с покупателем
        /// </summary>
        public string ContractNumber { get; set; }
        /// <summary>
        /// Сумма, по которой реализована позиция каталога
        /// </summary>
        public double Summ { get; set; }

        /// <summary>
        /// Находилось ли имущество/право в залоге у залогового кредитора
        /// </summary>
        public bool OwnedByMortgagee { get; set; }

        /// <summary>
        /// Содержит ли описание наименования залогового кредитора, принадлежит ли имущество/право залоговому кредитору
        /// </summary>
        public string MortgageeName { get; set; }
    }
}
