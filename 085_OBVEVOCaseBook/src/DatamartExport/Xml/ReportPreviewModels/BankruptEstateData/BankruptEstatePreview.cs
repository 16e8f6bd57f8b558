/*
 * Plain data row with a Name, an int Level and four cost values. It has no behavior and is used as
 * the element type of КПиРИ_Расширенный.bankruptEstatePreviews.
 */
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.Domain.Debtor;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.BankruptEstateData
{
    public class BankruptEstatePreview
    {
        /// <summary>
        /// The costs are stored as text, so any arithmetic on them needs the caller to parse them
        /// first.
        /// </summary>
        public string BalanceCostInclude { get; set; }
        public string MarketCostInclude { get; set; }
        public string BalanceCostExclude { get; set; }
        public string MarketCostExclude { get; set; }
        public int Level { get; set; }
        public string Name { get; set; }
    }
}
