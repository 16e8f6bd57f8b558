/*
 * Holds one mass repayment: its date, the ClaimInfo records it covers, and a flag marking it as
 * carried out. Each member is a plain read/write property over a private field, with no checks or
 * derived values.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace GARTARO.Data.CS.MassPayment.Model
{
    public class MassRepaymentInfo
    {
        /// <summary>
        /// Дата проведения погашения
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime repaymentDate;

        /// <summary>
        /// Требования
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<ClaimInfo> claims;

        /// <summary>
        /// Признак, что погашение проведено
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isConfirmed;

        public DateTime RepaymentDate
        {
            get => repaymentDate;
            set => repaymentDate = value;
        }

        /// <summary>
        /// The list is handed out and replaced by reference, so changes made through it alter this
        /// object; it stays null until assigned.
        /// </summary>
        public List<ClaimInfo> Claims
        {
            get => claims;
            set => claims = value;
        }

        public bool IsConfirmed
        {
            get => isConfirmed;
            set => isConfirmed = value;
        }
    }
}
