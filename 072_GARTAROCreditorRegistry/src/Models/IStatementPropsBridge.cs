/*
 * Host services the statement controller depends on: the main connection, kept only when it is MS
 * Access, the EFRSB and revocation dialogs, and error display.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace GARTARO.CreditorRegistry.Models
{
    public interface IStatementPropsBridge
    {
        IDbConnection MainConnection { get;  }

        CreditorStatementEfrsbInfo OpenEfrsbDemandProps(CreditorStatementInfo statementInfo, IDbConnection dbConn, IWin32Window parentForm = null);
        bool OpenStatementRevocationProps(CreditorStatementInfo statementInfo, IWin32Window parentForm = null);
        void ShowError(string errorMessage, Exception ex, IWin32Window parentForm = null);
    }
}
