using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    /// <summary>
    /// Mass repayment of the open claims of one building object: the objects of the procedure by
    /// name with their claim counts; the claims of the chosen object get one record each (the
    /// register date, the payment date and the requisites), then the window closes. Written from its
    /// callers and 110's decompiled copy.
    /// </summary>
    public class MassRepaymentByBuildingVM : BaseMassRepaymentVM
    {
        public MassRepaymentByBuildingVM(Form repaymentForm, Guid manProcId, IDbConnection conn)
            : base(repaymentForm, manProcId, conn)
        {
            BuildObjects = new ObservableCollection<BuildObjectVM>(_repaymentBO.GetBuildings()
                .Select(building => new BuildObjectVM(building) { ClaimCount = _repaymentBO.GetClaimsCountOfBuilding(building.Id) })
                .OrderBy(item => item.Name));
        }

        public override void RepaymentClaims()
        {
            if (!SelectedBuildObjectId.HasValue) return;
            _repaymentBO.CreateBuildingRepaymentsByBuildingId(SelectedBuildObjectId.Value, new CreditorClaimHistory { DateIn = RegisterDate, DatePaid = PaymentDate, Comment = Requisites });
            _repaymentBO.SendDatamartStatisticsRepaymentByBuilding();
            Commands.CloseWindow.Execute(null);
        }
    }
}
