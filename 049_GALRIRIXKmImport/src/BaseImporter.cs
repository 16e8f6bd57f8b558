/*
 * Shared base for the 1C importers: derived classes run a totals query in DoQuery, keeping it in
 * _itogi, and then hand out one item per GetNextKmItem call until it returns null. The date-less
 * DoQuery uses the end of the calculated period, and GetNextSubconto gives a default walk over
 * totals rows.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for BaseImporter.
    /// </summary>
    public abstract class BaseImporter : IKmImportFrom1C
    {
        #region Data

        protected IBookkeepingTotals _itogi;
        protected DateTime m_ItogiOnDate;
        protected bool m_HasQuery;

        private bool m_Interrupt;

        #endregion

        #region Methods

        public abstract IKmItem GetNextKmItem();
        public abstract void DoQuery(System.DateTime ItogiOnDate, Interop.Application1C.Interfaces.IServer1C Server1C);


        protected BaseImporter() { }

        public virtual void DoQuery(IServer1C Server1C) {
            DoQuery(Server1C.EndOfCalculatedPeriodBT(), Server1C);
        }


        /// <summary>
        /// Прерывание (установить - остановить обработку)
        /// </summary>
        public bool Interrupt {
            get { return this.m_Interrupt; }
            set { this.m_Interrupt = value; }
        } // Interrupt

        protected virtual bool GetNextSubconto(IReference SubcontoReference) {

            while (_itogi.GetSubconto(1))
            {

                // Needs a non-null reference; a row counts only if its code is found there and the
                // entry is not a group.
                if (SubcontoReference.FindByCode(_itogi.Subconto().Code, 0) && !SubcontoReference.IsGroup())
                    return true;


            }

            return false;

        }// GetNextSubconto

        #endregion
    }

}
