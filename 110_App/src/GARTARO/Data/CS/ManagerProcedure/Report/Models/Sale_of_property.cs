using System.Collections.Generic;
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Продажа имущества.
    /// </summary>
    public class СведенияОПродажеИмущества
    {
        /// <summary>
        /// Объекты проданные из КМ.
        /// </summary>
        public List<СведенияОПродажеОбъектаКМ> Проданные_объекты_КМ { get; set; }
        /// <summary>
        /// Итоговая сумма продажи.
        /// </summary>
        public string Итоговая_сумма_продажи { get; set; }
    }
}
