/*
 * Plain sales-row data with string-typed name, group, date, contract number and sum, plus an
 * IsGroup flag. Instances are held in КПиРИ_Расширенный.bankruptEstateSalesPreviews.
 */
namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.BankruptEstateSalesData
{
    public class BankruptEstateSalesPreview
    {
        public string EstateIncludedName { get; set; }
        public string GroupName { get; set; }
        /// <summary>
        /// Date and Sum are strings, so no date or number format is enforced here.
        /// </summary>
        public string Date { get; set; }
        public string ContractNumber { get; set; }
        public string Sum { get; set; }
        public bool IsGroup { get; set; }
    }
}
