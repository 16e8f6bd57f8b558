/*
 * Supplies the RETP tab and its AJAX handler with the current user id, edition, token, product
 * version and edition, and posts EFRSB trade drafts.
 */
using System;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.RETP
{
    public interface IRetpManUiBridge
    {
        Guid GetCurrentUserId();

        bool IsEnterprise();

        string GetToken();

        string GetProductVersion();

        string GetProductEdition();

        void PostEfrsbTradeDraft(Guid managerId, Guid procedureId, Guid debtorId, string publicationJson, IWin32Window owner);
    }
}
