using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Информация_о_привлеченных_специалистах
    /// </summary>
    public class Информация_о_привлеченных_специалистах
    {
        /// <summary>
        /// Специалисты
        /// </summary>
        public Специалист[] Специалисты { get => _Специалисты; set => _Специалисты = value; } private Специалист[] _Специалисты { get; set; }

        /// <summary>
        /// Общий_размер_выплат_единовременно
        /// </summary>
        public string Размер_итого_единовременно { get => _Размер_итого_единовременно; set => _Размер_итого_единовременно = value; } private string _Размер_итого_единовременно { get; set; }

        /// <summary>
        /// Общий_размер_выплат_месяц
        /// </summary>
        public string Размер_итого_месяц { get => _Размер_итого_месяц; set => _Размер_итого_месяц = value; } private string _Размер_итого_месяц { get; set; }

        /// <summary>
        /// Общий_размер_выплат_час
        /// </summary>
        public string Размер_итого_час { get => _Размер_итого_час; set => _Размер_итого_час = value; } private string _Размер_итого_час { get; set; }

        /// <summary>
        /// Общий_размер_выплат_квартал
        /// </summary>
        public string Размер_итого_квартал { get => _Размер_итого_квартал; set => _Размер_итого_квартал = value; } private string _Размер_итого_квартал { get; set; }
    }
}
