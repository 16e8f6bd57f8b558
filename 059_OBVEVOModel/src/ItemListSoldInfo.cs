using System;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.Model
{
    /// <summary>
    /// Опись проданного имущества
    /// </summary>
    public class ItemListSoldInfo
    {
        /// <summary>
        /// Получить или задать наименование имущества
        /// </summary>
        public string NameItem { get; set; }
        /// <summary>
        /// Получить или задать дату реализации
        /// </summary>
        public DateTime DateSold { get; set; }
        /// <summary>
        /// Получить или задать номер документа по реализации
        /// </summary>
        public string ContractNumber { get; set; }
        /// <summary>
        /// Получить или задать вырученную сумму
        /// </summary>
        public double Summ { get; set; }
        /// <summary>
        /// Получить или задать принадлежит ли кредианту
        /// </summary>
        public bool OwnedByMortgagee { get; set; }
        /// <summary>
        /// Получить или задать кредитор
        /// </summary>
        public string MortgageeName { get; set; }
    }
}
