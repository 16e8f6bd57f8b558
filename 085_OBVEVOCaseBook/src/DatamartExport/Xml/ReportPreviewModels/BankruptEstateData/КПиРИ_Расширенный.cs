/*
 * Extends КПиРИ with preview arrays, lists of expenses, subsidies, debtor debts and payments, and
 * one DebtorPhysicalModel. It mixes public fields and auto-properties, and both Newtonsoft.Json
 * and XmlSerializer include both kinds by default. Three members are renamed by attributes, and
 * the rest serialize under their own member names.
 */
using Newtonsoft.Json;
using OBVEVO.CaseBook.DatamartExport.Xml.Models.PersonalProperty;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.ExpensesData;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.SubsidiaryData;
using OBVEVO.CaseBook.Report.Xml;
using OBVEVO.Domain.Debtor;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.BankruptEstateData
{
    public class КПиРИ_Расширенный : КПиРИ
    {
        public BankruptEstatePreview[] bankruptEstatePreviews;
        /// <summary>
        /// The type is reached through the sibling namespace BankruptEstateSalesData, because no
        /// using directive imports it.
        /// </summary>
        public BankruptEstateSalesData.BankruptEstateSalesPreview[] bankruptEstateSalesPreviews;

        /// <summary>
        /// The JSON key and the XML element both use "Дебиторка", so rename them together to keep
        /// both outputs aligned.
        /// </summary>
        [JsonProperty("Дебиторка")]
        [XmlElement("Дебиторка")]
        public List<DebtorDebtInfo> debtorDebtList;

        public string totalSumSalesPreview { get; set; }

        /// <summary>
        /// Расходы
        /// </summary>
        public List<ExpensesModel> expensesModel;

        /// <summary>
        /// Субсиды
        /// </summary>
        public List<SubsidiaryModel> subsidiaryModel;

        public PersonalPropertyModel[] Имущество_Гражданина;

        /// <summary>
        /// With XmlElement on a list, XmlSerializer writes each Payment as a repeated Выплаты
        /// element directly inside the parent, with no wrapping element.
        /// </summary>
        [JsonProperty("Выплаты")]
        [XmlElement("Выплаты")]
        public List<Payment> Payments { get; set; }

        [JsonProperty("ДанныеФЛ")]
        [XmlElement("ДанныеФЛ")]
        public DebtorPhysicalModel DebtorAdditionalInfo { get; set; }

    }
}
