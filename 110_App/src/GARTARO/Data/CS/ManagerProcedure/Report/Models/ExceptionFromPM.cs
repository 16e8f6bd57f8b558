using System.Collections.Generic;
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Исключения из КМ.
    /// </summary>
    public class ИсключенияИзКМ
    {
        /// <summary>
        /// Наименование объекта, вид имущества.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Основание исключения.
        /// </summary>
        public string Исключение { get; set; }
    }

    /// <summary>
    /// Объекты исключенные из КМ.
    /// </summary>
    public class ОбъектыИсключенныеИзКМ
    {
        /// <summary>
        /// Объекты исключенные из КМ.
        /// </summary>
        public List<ИсключенияИзКМ> СписокОбъектов { get; set; }
    }
}
