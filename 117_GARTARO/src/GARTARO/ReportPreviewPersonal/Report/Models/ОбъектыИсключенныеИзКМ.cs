/*
 * Lists objects as ИсключенияИзКМ entries, each pairing a Наименование with an Исключение as text;
 * the list is null until set.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// ОбъектыИсключенныеИзКМ
    /// </summary>
    public class ОбъектыИсключенныеИзКМ
    {
        public List<ИсключенияИзКМ> СписокОбъектов { get => _СписокОбъектов; set => _СписокОбъектов = value; } private List<ИсключенияИзКМ> _СписокОбъектов { get; set; }
    }

    public class ИсключенияИзКМ
    {
        public string Наименование { get => _Наименование; set => _Наименование = value; } private string _Наименование { get; set; }

        /// <summary>
        /// Free text; nothing checks it against Наименование or the rest of the list.
        /// </summary>
        public string Исключение { get => _Исключение; set => _Исключение = value; } private string _Исключение { get; set; }
    }
}
