namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Жалоба.
    /// </summary>
    public class Жалоба
    {
        /// <summary>
        /// Документ, содержащий решения.
        /// </summary>
        public string Документ_по_итогам { get; set; }
        
        /// <summary>
        /// Заявитель, адрес.
        /// </summary>
        public string Заявитель { get; set; }

        /// <summary>
        /// Содержание.
        /// </summary>
        public string Содержание { get; set; }

        /// <summary>
        /// Квалификация.
        /// </summary>
        public string Квалификация { get; set; }

        /// <summary>
        /// рассмотревшая организация.
        /// </summary>
        public РассмотревшаяОрганизация Рассмотрение { get; set; }

        /// <summary>
        /// Сведения о пересмотре.
        /// </summary>
        public string Сведения_о_пересмотре { get; set; }
    }

    /// <summary>
    /// Жалоба.
    /// </summary>
    public class ЖалобаМодель
    {
        /// <summary>
        /// Сведения о заявителе.
        /// </summary>
        public string СведенияОЗаявителе { get; set; }

        /// <summary>
        /// Содержание.
        /// </summary>
        public string СодержаниеЖалобы { get; set; }

        /// <summary>
        /// Статья.
        /// </summary>
        public string Статья { get; set; }

        /// <summary>
        /// Рассмотревшая организация.
        /// </summary>
        public string СведенияОРассмотрении { get; set; }

        /// <summary>
        /// Дата рассмотрения
        /// </summary>
        public string ДатаРассмотрения { get; set; }

        /// <summary>
        /// Номер документа вынесенного по итогам рассмотрения.
        /// </summary>
        public string НомерДокументаПоИтогам { get; set; }

        /// <summary>
        /// Приятое решение по результатам рассмотрения.
        /// </summary>
        public string ПриятоеРешение { get; set; }

        /// <summary>
        /// Сведения о пересмотре.
        /// </summary>
        public string СведенияОПересмотре { get; set; }
    }
}
