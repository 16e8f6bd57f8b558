/*
 * Describes the mass repayment view model for build objects: the object list, the chosen object
 * id, requisites, register and payment dates, and RepaymentClaims.
 */
using System;
using System.Collections.ObjectModel;
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common
{
    public interface IMassRepaymentVM
    {
        ObservableCollection<BuildObjectVM> BuildObjects { get; set; }
        Guid? SelectedBuildObjectId { get; set; }
        string Requisites { get; set; }
        DateTime? RegisterDate { get; set; }
        DateTime? PaymentDate { get; set; }
        void RepaymentClaims();
    }
}
