using System.Windows.Forms;
using OBVEVO.Data;

namespace GARTARO.Data.CS.LivingWage.Model
{
    /// <summary>
    /// What the living-wage calculation needs from the main program (its LivingWageBridge): the
    /// debtor card, the living wage for the debtor's region and the data mart's region and rule pages.
    /// </summary>
    public interface ILivingWageBridge
    {
        bool IsUseNewUpdateMethod { get; }
        DeptorDS.DeptorRow OpenDeptorProps(Form owner, string debtorFio = "");
        string GetLivingWageDeptor(string addressText);
        void OpenEditRegionInDataMart(string regionName);
        void OpenReglamentURL(string url);
    }
}
