using System.Collections.Generic;
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Приложенный документ.
    /// </summary>
    public class ПриложенныйДокумент
    {
        /// <summary>
        /// Порядковый номер.
        /// </summary>
        public int Номер_по_порядку { get; set; }
        
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Доп документы.
        /// </summary>
        public List<Дополнение_к_документу> Дополнения_к_документу { get; set; }
    }

    /// <summary>
    /// Дополнение к документу.
    /// </summary>
    public class Дополнение_к_документу
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }
    }
}
