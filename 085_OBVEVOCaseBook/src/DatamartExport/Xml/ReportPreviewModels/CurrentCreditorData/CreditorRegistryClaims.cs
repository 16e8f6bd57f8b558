using OBVEVO.CaseBook.Xml;
using OBVEVO.Data;
using OBVEVO.Model;


namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData
{
    /// <summary>
    /// Данные о требованиях кредиторов
    /// </summary>
    public class CreditorRegistryClaims
    {
        /// <summary>
        /// Процент требования в реестре
        /// </summary>
        public string Percent { get; set; }
        /// <summary>
        /// Отмененное требование
        /// </summary>
        public string Cancel { get; set; }
        /// <summary>
        /// Кредитор из реестра
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Сумма кредит.требований
        /// </summary>
        public string Sum { get; set; }
        /// <summary>
        /// Является заявителем
        /// </summary>
        public bool IsCreditor { get; set; }
        /// <summary>
        /// Дата включения в реестр
        /// </summary>
        public string Date { get; set; }
        /// <summary>
        /// Кол-во требований у заявителя в реестре
        /// </summary>
        public int Count { get; set; }
    }
}    
