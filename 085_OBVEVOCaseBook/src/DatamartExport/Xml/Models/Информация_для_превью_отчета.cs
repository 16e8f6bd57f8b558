/*
 * Holds the data for a report preview. It inherits every member of the procedure report data and
 * adds extended sections, creditor meetings, the debtor's bank cards and accounts, register
 * formation details and measures, all as settable properties with no logic of their own.
 */
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.BankruptEstateData;
using OBVEVO.CaseBook.Report.Xml;
using System.Collections.Generic;

namespace OBVEVO.CaseBook.DatamartExport.Xml.Models
{
    /// <summary>
    /// Extends the procedure report data. Every property name here becomes an output name, because
    /// none has an attribute.
    /// </summary>
    public class Информация_для_превью_отчета : Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре
    {
        /// <summary>
        /// Here and on the next two lines the property shares its type's name, which C# allows.
        /// </summary>
        public НиРД_Расширенный НиРД_Расширенный { get; set; }
        public КПиРИ_Расширенный КПиРИ_Расширенный { get; set; }
        public CreditorMeetingList CreditorMeetingList { get; set; }
        public string CostUnits { get; set; }
        public bool IsExtraDataNeeded { get; set; }
        public List<string> ActionReports { get; set; }
        public DebtorBankCard[] DebtorBankCards { get; set; }
        public DebtorBankAccount[] DebtorBankAccounts { get; set; }
        public string OtherInformation { get; set; }
        public bool IsIndividual { get; set; }
        /// <summary>
        /// Unlike the lines above, this property's name differs from its type's name.
        /// </summary>
        public Информация_о_формировании_реестра Формирование_реестра { get; set; }
        public Информация_о_мере[] Информация_о_мерах { get; set; }
    }
}
