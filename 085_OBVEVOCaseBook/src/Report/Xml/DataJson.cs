/*
 * Plain data classes with only settable properties and no behaviour, used to carry case and debt
 * details. DebtorDebtInfo is the root of the debt side: it refers to one object per stage
 * (pretension, court, writ, the debtor's bankruptcy and sale) plus a list of deductions. Nothing
 * here checks values or keeps the stages consistent, so any such rule falls to the code that fills
 * or reads them.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Every field is a string, dates and results included, so values go through exactly as given,
    /// with no parsing or format check.
    /// </summary>
    public class MeasuresJson
    {
        public string Номер { get; set; }
        public string ВидМеры { get; set; }
        public string ПринятаяМера { get; set; }
        public string ДатаПринятойМеры { get; set; }
        public string Результат { get; set; }
        public string ИзДелопроизводства { get; set; }
        public string ДанныеОбИсходящем { get; set; }
        public string IDИсходящего { get; set; }
        public string НаименованиеПолучателя { get; set; }

    }
    /// <summary>
    /// Like MeasuresJson, the date and the amount are kept as strings, so sums can't be added up
    /// without first parsing them.
    /// </summary>
    public class SubsidiaryJson
    {
        public string Номер { get; set; }
        public string ПривлечённыеЛица { get; set; }
        public string ДатаТребований { get; set; }
        public string СуммаТребований { get; set; }
        public string Результат { get; set; }
    }

    public class DebtorDebtInfo
    {
        public bool IsPersonalItem { get; set; }
        public string DebtorName { get; set; }
        public string DebtorINN { get; set; }
        /// <summary>
        /// The sums are doubles that start at 0, so an unset amount can't be told apart from a real
        /// zero, while Percent stays free text.
        /// </summary>
        public double DebtSum { get; set; } = 0;
        public string Percent { get; set; }
        public double PaidSum { get; set; } = 0;
        public double ExactSum { get; set; } = 0;
        public double RepaidSum { get; set; } = 0;
        public string Notes { get; set; }
        /// <summary>
        /// The stage objects are not created here and stay null until assigned, so readers must
        /// null-check each one before reading its fields.
        /// </summary>
        public DebtPretenzionInfo DebtPretenzionInfo { get; set; }
        public DebtCourtInfo DebtCourtInfo { get; set; }
        public DebtExecutiveDocumentInfo DebtExecutiveDocumentInfo { get; set; }
        public DebtDebitorBankruptcyInfo DebtDebitorBankruptcyInfo { get; set; }
        /// <summary>
        /// The list is also left null rather than empty, so a null list and an empty list can both
        /// mean "no deductions".
        /// </summary>
        public List<DebtDeductInfo> DebtDeductList { get; set; }
        public DebtSaleInfo DebtSaleInfo { get; set; }

    }
    public class DebtPretenzionInfo
    {
        /// <summary>
        /// The flag and its date are set on their own, so IsSend can be false while SendDate holds
        /// a value.
        /// </summary>
        public bool IsSend { get; set; } = false;
        public bool IsAnswerReceived { get; set; } = false;
        public DateTime? SendDate { get; set; }
        public DateTime? AnswerReceivedDate { get; set; }
        public double ApprovedSumm { get; set; } = 0;
        public string Notes { get; set; }
    }

    public class DebtCourtInfo
    {
        public bool IsSend { get; set; } = false;
        public bool IsCourtHearingScheduled { get; set; } = false;
        public DateTime? SendDate { get; set; }
        public DateTime? CourtHearingDate { get; set; }
        /// <summary>
        /// The hearing time is kept apart from CourtHearingDate and either may be null without the
        /// other.
        /// </summary>
        public TimeSpan? CourtHearingTime { get; set; }
        public string CourtTitle { get; set; }
        public string CaseNumber { get; set; }
        public string Notes { get; set; }
    }

    public class DebtExecutiveDocumentInfo
    {
        public bool IsExecutiveListReceived { get; set; } = false;
        public string DocSeries { get; set; }
        public string DocNumber { get; set; }
        public DateTime? DocDate { get; set; }
        public double ExecutiveListSum { get; set; } = 0;
        public bool IsEnforcementProceedingsInitiated { get; set; } = false;
        public DateTime? DateOfInitiationOfEnforcementProceedings { get; set; }
        public string NumberOfEnforcementProceedings { get; set; }
        public string NameOfTheBailiff { get; set; }
        public bool IsEnforcementProceedingsCompleted { get; set; } = false;
        public DateTime? DateOfCompletionOfTheEnforcementProceedings { get; set; }
        public string EndReason { get; set; }
        public string Notes { get; set; }
    }

    public class DebtDebitorBankruptcyInfo
    {
        public string BankruptStatus { get; set; }
        public string CaseNumber { get; set; }
        public bool IsIncludeInRegistrySend { get; set; } = false;
        public DateTime? IncludeInRegistrySendDate { get; set; }
        public string Notes { get; set; }
    }

    /// <summary>
    /// One entry per deduction, and a debtor may hold several in DebtDeductList.
    /// </summary>
    public class DebtDeductInfo
    {
        public double Amount { get; set; } = 0;
        public string Notes { get; set; }
    }

    public class DebtSaleInfo
    {
        /// <summary>
        /// As with the other stages, IsSold does not require SoldDate or SoldSum to be set.
        /// </summary>
        public bool IsSold { get; set; } = false;
        public double SoldSum { get; set; } = 0;
        public DateTime? SoldDate { get; set; }
        public string SoldDocNum { get; set; }
        public string Notes { get; set; }
    }
}
