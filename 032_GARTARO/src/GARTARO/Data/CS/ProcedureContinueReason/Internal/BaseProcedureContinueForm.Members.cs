using System;
using GARTARO.Data.CS.ProcedureContinueReason.Interface;

namespace GARTARO.Data.CS.ProcedureContinueReason.Internal
{
    /// <summary>
    /// The members each reason dialog fills in for its own reason enum.
    /// </summary>
    public abstract partial class BaseProcedureContinueForm<TEnum>
    {
        public abstract int SelectedReasonCount { get; }

        public abstract string FormulationText { get; }

        public abstract string CustomText { get; }

        protected abstract void ContinueReasonChanged(object sender, EventArgs e);

        object IContinueReasonFormInfo.ContinueReason => _reasons;
    }
}
