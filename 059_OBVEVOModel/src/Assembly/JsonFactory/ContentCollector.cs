/*
 * Gathers debtor, manager and procedure details for one manager procedure into a single anonymous
 * object. The constructor only stores the procedure ID. GetContent looks up the procedure's first
 * row to fill DebtorID and ManagerID, and the private getters then load their data by those IDs.
 */
using System;
using OBVEVO.Data.BO;
using OBVEVO.Model.Assembly.Interfaces;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Common;
using OBVEVO.Domain.Manager.ManagerData;

namespace OBVEVO.Model.Assembly.JsonFactory
{
    public class ContentCollector : IContentCollector
    {
        public Guid DebtorID { get; set; }
        public Guid ManagerID { get; set; }
        public Guid ManagerProcedureID { get; set; }
        public ContentCollector(Guid managerProcedureID)
        {
            ManagerProcedureID = managerProcedureID;
        }
        public object GetContent()
        {
            // Both IDs must be assigned here, before the anonymous object is built, because
            // GetDebtorFullInfo and GetManager read them.
            DebtorID = ManagerProcedureBO.GetByManProcId(ManagerProcedureID).ManagerProcedure[0].deptor_id;
            ManagerID = ManagerProcedureBO.GetByManProcId(ManagerProcedureID).ManagerProcedure[0].manager_id;

            return new
            {
                deptor = GetDebtorFullInfo(),
                manager = GetManager(),
                procedure = GetManagerProcedure()
            };
        }

        private ManagerFullInfo GetManager()
        {
            return ManagerBO.GetManagerInfo(ManagerID);
        }

        private DebtorFullInfo GetDebtorFullInfo()
        {
            return DeptorBO.GetDebtorInfo(DebtorID);
        }

        private object GetManagerProcedure()
        {
            return ManagerProcedureBO.GetManagerProcedureInfo(ManagerProcedureID);
        }
    }
}
