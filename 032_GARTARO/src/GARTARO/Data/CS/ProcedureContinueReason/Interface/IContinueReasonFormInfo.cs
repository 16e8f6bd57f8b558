using System;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ProcedureContinueReason.Interface
{
    /// <summary>
    /// What the continue-reason dialog hands back to its caller after it closes.
    /// </summary>
    public interface IContinueReasonFormInfo
    {
        DialogResult DialogResult { get; set; }

        Enum ContinueReason { get; }

        string CustomText { get; }

        string FormulationText { get; }

        int SelectedReasonCount { get; }
    }
}
