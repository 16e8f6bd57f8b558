/*
 * Bundles the options for one data transfer run: per-procedure switches in Procedures, global
 * on/off flags, the user and manager Guids, and string values such as token, paths, contract
 * number and version. It has no logic of its own and checks none of its values.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.CaseBook
{
    public class DataTransferSettings
    {
        /// <summary>
        /// Nothing here sets a value, so an unassigned Procedures stays null, and readers must
        /// allow for null or empty.
        /// </summary>
        public IEnumerable<DataTransferProcedureInfoShort> Procedures { get; set; }

        public bool ShouldSaveClaims { get; set; }

        public bool SkipClaimsWithoutContactData { get; set; }

        public bool ShouldSyncWithGoogleCalendar { get; set; }

        public bool DownloadEfrsbMessage { get; set; }

        public bool AddElrolorOutcomes { get; set; }

        public bool IsConfirmedOutcomes { get; set; }

        public bool AutomationEfrsbMessageInManagerProcedureProps { get; set; }

        public bool AutomationEfrsbMessageInMeetingProps { get; set; }

        public bool AutomationEfrsbMessageInCreditorClaimAboutReceiving { get; set; }

        public bool AutomationEfrsbMessageInCreditorClaimAboutInclusion { get; set; }

        public bool GetCourtDates { get; set; }

        public bool SaveCourtDocs { get; set; }

        public Guid UserId { get; set; }

        public Guid ManagerId { get; set; }

        public string AMAVersion { get; set; }

        public bool IsAutomatic { get; set; }

        public string LogFilePath { get; set; }

        public string Token { get; set; }

        public string ContractNumber { get; set; }

        public string ProductEdition { get; set; }

        public bool DeleteContentAfterSync { get; set; }

        public string ContentSyncPath { get; set; }

        public bool IsSendDebtorsDebt { get; set; }

        /// <summary>
        /// Separate from the SendKmForBidding flag on each procedure entry; this class does not
        /// link the two.
        /// </summary>
        public bool SendKmForBidding { get; set; }

        public bool LoadControlPersons { get; set; }
    }
}
