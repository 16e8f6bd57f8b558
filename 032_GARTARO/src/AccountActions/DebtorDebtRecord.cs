/*
 * Describes one debtor debt as a flat data record: its id and number, debtor details, the
 * grounding document, exclusion flags, nullable sums, free-text case stages, attached files and
 * nested exact, repayment and deduction models. Newtonsoft attributes fix the JSON key of each
 * PascalCase member, while the lower-case members carry no attribute.
 */
namespace AccountActions
{
    using GARTARO.Data.CS.DebitorDebt.Model;
    using App.Contacts;
    using DataAccess;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using gartaro.datamart;

    internal class DebtorDebtRecord
    {
        public Guid id { get; set; }
        public long number { get; set; }
        public DebitorInfo debitor { get; set; }
        public DebtInfo debt { get; set; }
        public string vid_doc { get; set; }
        public string num_doc { get; set; }
        public string date_doc { get; set; }
        public bool continueCreateDebitor { get; set; }
        public bool itemExclude { get; set; }
        public bool itemNotIncluded { get; set; }
        public string reasonForExcluded { get; set; }
        /// <summary>
        /// The sums are nullable, so an amount that is absent stays distinct from zero.
        /// </summary>
        public double? sum_debt_primary { get; set; }
        public double? sum_repaid_debtor { get; set; }
        public double? sum_debt_current { get; set; }
        public double? sum_exacted { get; set; }
        public double? sum_estimated { get; set; }
        public double? sum_debited { get; set; }
        public string pretenzion_info { get; set; }
        public string court_info { get; set; }
        public string executive_documents_info { get; set; }
        public string bankruptcy_info { get; set; }
        public string sale_info { get; set; }
        public string mimelioPrice { get; set; }
        public string mimelioUrl { get; set; }
        public string mimelioData { get; set; }
        public bool allowSendToMimelio { get; set; }
        public string comment { get; set; }
        /// <summary>
        /// Each attached file carries its own change status in FileItem.
        /// </summary>
        public List<FileItem> fileList { get; set; }
        public bool inReport { get; set; }
        public string bidding_stage { get; set; }
        public string region { get; set; }
        public ExposureRecipients recepients { get; set; }
        public List<Efrsb_property_class> fedresurs_class { get; set; }

        [JsonProperty("exact")]
        public DebtExactModel Exact { get; set; }

        /// <summary>
        /// Repayment transactions plus a remaining sum; its serialized totalAmount adds both, so
        /// transactions of 300 and 200 with a remainder of 200 give 700.
        /// </summary>
        [JsonProperty("repaynment")]
        public RepaynmentDebtorDebtModel Repaynment { get; set; }

        [JsonProperty("deduct")]
        public DebtDeductModel Deduct { get; set; }

        [JsonProperty("hasSupport")]
        public bool HasSupport { get; set; }

        [JsonProperty("hasMimelioSubscribe")]
        public bool HasMimelioSubscribe { get; set; }

        [JsonProperty("hasOldDownloadedAnalyse")]
        public bool HasOldDownloadedAnalyse { get; set; }
    }

}
