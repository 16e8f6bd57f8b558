using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for IKmImportFrom1C.
    /// </summary>
    public interface IKmImportFrom1C
    {

        #region Methods

        /// <summary>
        /// Returns null once the data is used up or, for debtors, after an interrupt.
        /// </summary>
        IKmItem GetNextKmItem();

        /// <summary>
        /// Прерывание (установить - остановить обработку)
        /// </summary>
        bool Interrupt{ get; set; }

        void DoQuery(DateTime ItogiOnDate, GALRIRIX.Interop.Application1C.Interfaces.IServer1C Server1C);

        /// <summary>
        /// Same as the dated form, using the end of the calculated totals period.
        /// </summary>
        void DoQuery(IServer1C Server1C);

        #endregion

    }
}
