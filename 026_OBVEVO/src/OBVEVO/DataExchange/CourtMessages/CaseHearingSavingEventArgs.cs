/*
 * Carries an Appointment and its CourtMessageInfo as the payload of an event. The constructor sets
 * both values, and two plain get/set properties read or replace them through private backing
 * fields. Those fields are hidden from the debugger, so only the properties show when an instance
 * is inspected.
 */
namespace OBVEVO.DataExchange.CourtMessages
{
    using System;
    using System.Diagnostics;

    using global::GARTARO.Domain;

    /// <summary>
    /// Аргументы события CaseHearingSaving
    /// </summary>
    public class CaseHearingSavingEventArgs : EventArgs
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Appointment caseHearingData;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CourtMessageInfo caseHearingDatePlaceInfo;

        /// <summary>
        /// Заседание
        /// </summary>
        public Appointment CaseHearingData
        {
            get
            {
                return this.caseHearingData;
            }
            set
            {
                this.caseHearingData = value;
            }
        }

        /// <summary>
        /// Дата и место заседания
        /// </summary>
        public CourtMessageInfo CaseHearingDatePlaceInfo
        {
            get
            {
                return this.caseHearingDatePlaceInfo;
            }
            set
            {
                this.caseHearingDatePlaceInfo = value;
            }
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public CaseHearingSavingEventArgs(Appointment appointment, CourtMessageInfo courtInfo)
        {
            // Assigns through the property setters rather than the fields. Neither argument is
            // checked, so nulls are stored as given, and both values stay publicly replaceable
            // after construction.
            this.CaseHearingData = appointment;
            this.CaseHearingDatePlaceInfo = courtInfo;
        }

    }
}
