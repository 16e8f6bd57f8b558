
namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels
{ 
    /// <summary>
    /// Данные процедуры конкурсного производства
    /// </summary>
    public class ProcedureData
    {
        /// <summary>
        /// Дата процедуры конкурсного производства
        /// </summary>
        public string Дата_Процедуры {get; set;}
        /// <summary>
        /// ДатаФормированияОтчета
        /// </summary>
        public string ДатаФормированияОтчета { get; set; }
    }
}
