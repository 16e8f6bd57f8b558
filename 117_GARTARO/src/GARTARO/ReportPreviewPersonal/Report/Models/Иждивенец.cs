using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Иждивенец
    /// </summary>
    public class Иждивенец
    {
        /// <summary>
        /// Иждивенец_имя
        /// </summary>
        public string Имя { get => _Имя; set => _Имя = value; } private string _Имя { get; set; }

        /// <summary>
        /// Иждивенец_Дата_рождения
        /// </summary>
        public string Дата_рождения { get => _Дата_рождения; set => _Дата_рождения = value; } private string _Дата_рождения { get; set; }

        /// <summary>
        /// Иждивенец_Прожиточный_минимум
        /// </summary>
        public bool Прожиточный_минимум_выплачивается { get => _Прожиточный_минимум_выплачивается; set => _Прожиточный_минимум_выплачивается = value; } private bool _Прожиточный_минимум_выплачивается { get; set; }

        /// <summary>
        /// Иждивенец_Прожиточный_минимум_Не_выплачивается
        /// </summary>
        public string Основание_не_выплаты_прожиточного_минимума { get => _Основание_не_выплаты_прожиточного_минимума; set => _Основание_не_выплаты_прожиточного_минимума = value; } private string _Основание_не_выплаты_прожиточного_минимума { get; set; }
    }
}
