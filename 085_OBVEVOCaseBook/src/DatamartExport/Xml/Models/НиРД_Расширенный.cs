/*
 * Extends НиРД with three settable members: an ExpensesModel list, a SubsidiaryModel list and an
 * Информация_о_плане_реструктуризации value.
 */
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.ExpensesData;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.SubsidiaryData;
using OBVEVO.CaseBook.Report.Xml;
using System.Collections.Generic;

namespace OBVEVO.CaseBook.DatamartExport.Xml.Models
{
    public class НиРД_Расширенный : НиРД
    {
        /// <summary>
        /// There is no initializer, so this and the members below stay null until assigned, and
        /// readers must handle null.
        /// </summary>
        public List<ExpensesModel> expensesModel { get; set; }

        public List<SubsidiaryModel> subsidiaryModels { get; set; }

        public Информация_о_плане_реструктуризации План_реструктуризации { get; set; }
    }
}
