/*
 * Declares the UI-side calls the deposit analysis code relies on: the database connection, opening
 * a procedure's deposit card, producing Word or PDF documents for a set of procedures, choosing or
 * creating a folder, and showing errors, each tied to an owner window.
 */
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    // Интерфейс моста для работы с данными 
    // о денежном депозите по делу о банкротстве
    public interface IDepositBridge
    {
        IDbConnection Connection { get; }
        InfoAboutDeposit OpenInfoAboutDeposit(Guid manprocId, IWin32Window owner);
        void OpenDocumentInWORD(IEnumerable<Guid> manprocIdList, IWin32Window owner);
        String OpenFolderDialog(IWin32Window owner, string pathSave, string defaultPathDeposit);
        Boolean AskAndCreateDirectory(string path, IWin32Window owner);
        void GenerateDocumentInPdf(IEnumerable<Guid> manprocIdList, IWin32Window owner, string pathFolder, bool addSignAu, bool isOpenAfterSave);
        void ShowError(string errorMessage, Exception exception, IWin32Window owner);
    }
}
