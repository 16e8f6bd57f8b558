/*
 * Defines the importer contract and its shared base. A caller runs DoQuery, optionally without a
 * date, and then calls GetNextKmItem until it returns null. BaseImporter holds the totals query
 * and report date that subclasses set in DoQuery. Its default GetNextSubconto walks the group-1
 * subconto against a reference, and it carries an Interrupt flag.
 * DateOutRangeCalculatedPeriodException is thrown when the requested date lies after the end of
 * the calculated period.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.KmImport
{

    public interface IKmImportFrom1C
    {
        IKmItem GetNextKmItem();
        bool Interrupt { get; set; }
        void DoQuery(DateTime ItogiOnDate, IServer1C Server1C);
        void DoQuery(IServer1C Server1C);
    }

    /// <summary>
    /// Encapsulates class methods.
    /// </summary>
    public abstract class BaseImporter : IKmImportFrom1C
    {
        protected IBookkeepingTotals _itogi;
        protected DateTime m_ItogiOnDate;
        protected bool m_HasQuery;

        /// <summary>
        /// Only stored by this class; among the importers shown, only DebtorDeptsImport1C reads it.
        /// </summary>
        private bool fInterrupt;

        protected BaseImporter()
        {
        }

        /// <summary>
        /// Uses the end of the calculated period as the date, so the date checks in the subclasses
        /// pass.
        /// </summary>
        public virtual void DoQuery(GALRIRIX.Interop.Application1C.Interfaces.IServer1C Server1C)
        {
            DoQuery(Server1C.EndOfCalculatedPeriodBT(), Server1C);
        }

        public abstract IKmItem GetNextKmItem();

        public abstract void DoQuery(System.DateTime ItogiOnDate, GALRIRIX.Interop.Application1C.Interfaces.IServer1C Server1C);

        public bool Interrupt
        {
            set
            {
                fInterrupt = value;
            }
            get
            {
                return fInterrupt;
            }
        }

        /// <summary>
        /// Moves the reference to the next group-1 subconto whose code it contains and which is not
        /// a group. SubcontoReference must not be null, because FindByCode is called on it.
        /// </summary>
        protected virtual bool GetNextSubconto(IReference SubcontoReference)
        {
            while (_itogi.GetSubconto(1))
                if (SubcontoReference.FindByCode(_itogi.Subconto().Code, 0) && !SubcontoReference.IsGroup())
                    return true;
            return false;
        }
    }

    /// <summary>
    /// Thrown by importers from DoQuery when ItogiOnDate is later than EndOfCalculatedPeriodBT.
    /// </summary>
    [Serializable()]
    public class DateOutRangeCalculatedPeriodException : System.ApplicationException
    {
        public DateOutRangeCalculatedPeriodException()
        {
        }

        public DateOutRangeCalculatedPeriodException(string message)
            : base(message)
        {
        }

        public DateOutRangeCalculatedPeriodException(string message, System.Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
