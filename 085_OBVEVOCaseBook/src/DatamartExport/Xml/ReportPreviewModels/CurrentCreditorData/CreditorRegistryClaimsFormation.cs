using OBVEVO.CaseBook.Xml;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData
{
    /// <summary>
    /// Формирование реестра требований кредиторов
    /// </summary>
    public class CreditorRegistryClaimsFormation
    {
        /// <summary>
        /// опубликован проект
        /// </summary>
        public string Publication{ get; set; }
        /// <summary>
        /// подано заявлений
        /// </summary>
        public string Notification { get; set; }
        /// <summary>
        /// дата закртия реестра
        /// </summary>
        public string RegistryDateClose { get; set; }
        /// <summary>
        /// рассмотрено требований в установленном порядке
        /// </summary>
        public int ClaimsViewed { get; set; }
        /// <summary>
        /// включено кредиторов
        /// </summary>
        public int CreditorsCountIncluded { get; set; }
    }
}    
