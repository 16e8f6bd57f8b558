using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;


namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Жалоба
    /// </summary>
    public class Жалоба
    {
        /// <summary>
        /// По_итогам_направляем_документ
        /// </summary>
        public string Документ_по_итогам { get => _Документ_по_итогам; set => _Документ_по_итогам = value; } private string _Документ_по_итогам { get; set; }

        /// <summary>
        /// Заявитель
        /// </summary>
        public string Заявитель { get => _Заявитель; set => _Заявитель = value; } private string _Заявитель { get; set; }

        /// <summary>
        /// Содержание
        /// </summary>
        public string Содержание { get => _Содержание; set => _Содержание = value; } private string _Содержание { get; set; }

        /// <summary>
        /// Квалификация
        /// </summary>
        public string Квалификация { get => _Квалификация; set => _Квалификация = value; } private string _Квалификация { get; set; }

        /// <summary>
        /// ОрганРассмотревший
        /// </summary>
        public РассмотревшаяОрганизация Рассмотрение { get => _Рассмотрение; set => _Рассмотрение = value; } private РассмотревшаяОрганизация _Рассмотрение { get; set; }

        /// <summary>
        /// Сведения_об_организации_проводившей_пересмотр
        /// </summary>
        public string Сведения_о_пересмотре { get => _Сведения_о_пересмотре; set => _Сведения_о_пересмотре = value; } private string _Сведения_о_пересмотре { get; set; }

        /// <summary>
        /// Дата_поступления_жалобы
        /// </summary>

        public string Дата_поступления_жалобы { get => _Дата_поступления_жалобы; set => _Дата_поступления_жалобы = value; } private string _Дата_поступления_жалобы { get; set; }
        
    }
}
