/*
 * Assigns explicit numbers from 0 to 28, with Custom at 0 as the default value, so moving members
 * around leaves every value unchanged.
 */
using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Тип календарного события
    /// </summary>
    public enum AppointmentType
    {
        Custom = 0,
        Action = 1,
        Assembly = 2,
        News = 3,
        Analytics = 4,
        AssemblyNotification = 5,  
        AssemblyProtocol = 6, 
        ReportFinManager = 7,
        AssemblyElrolor = 8,
        ProcedureImplementationFedresurse = 9,
        FinishProcedureFedresurse = 10,
        AssignedManagerFedresurse = 11,
        InvalidDeal = 12,
        AssignedManagerCommersant = 13,
        AssemblyResultFedresurse = 14,
        ReportKP = 15,
        StatementToTaxationKP = 16,
        AssemblyDocs = 17,
        AssemblyReg = 18,
        /// <summary>
        /// Numbering skips 19 and 20 after AssemblyReg, so those integers cast to this enum have no
        /// name and fail Enum.IsDefined.
        /// </summary>
        DatabaseBackupRemind = 21,
        SupportEndBackupRemind = 22,
        /// <summary>
        /// 23 is skipped as well, before the run from 24 to 28.
        /// </summary>
        EfrsbTrade = 24,
        EfrsbCreditorMeeting = 25,
        EfrsbCommitteeMeeting = 26,
        EfrsbWorkerMeeting = 27,
        EfrsbParticipantsBuildingMeeting = 28
    }
}
