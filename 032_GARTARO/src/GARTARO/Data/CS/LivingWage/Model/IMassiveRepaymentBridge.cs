using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using OBVEVO.Data;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.SaveToPathDocument;

namespace GARTARO.Data.CS.LivingWage.Model
{
    /// <summary>
    /// What the mass living-wage repayment needs from the main program (132's LivingWageRepaymentBridge,
    /// 140's LivingWageDocumentService): the connection and edition, the repayment and its pension-fund
    /// document, the preamble of a request, the debtor card, the living wages by region and the outgoing mail.
    /// </summary>
    public interface IMassiveRepaymentBridge
    {
        bool IsEnterprise { get; }
        IDbConnection Connection { get; }
        void GeneratePermissonFundDoc(string documentHtml, SaveToPathPermissionFund accountTransInfo, Action<string> progress = null);
        PreambleParams GetPreambleParams(Guid manProcId, Guid managerId, Guid debtorId);
        string CreateRepayment(DebtorLivingWageInfo livingWageInfo);
        DeptorDS.DeptorRow OpenDebtorProps(Guid manProcId, Guid debtorId, string mode = null, IWin32Window owner = null);
        ILivingWageBridge GetLivingWageBridge(Guid manProcId, Guid debtorId);
        IDictionary<string, gartaro.datamart.Client.SubLevelBase> GetLivingWagesByRegionDic();
        DebtorLivingWageInfo UpdateLivingWages(DebtorLivingWageInfo livingWageInfo);
        bool CheckIsRecursiveOwner(Form owner);
        void CreateMailOut(MailOutInfo mailOutInfo);
    }
}
