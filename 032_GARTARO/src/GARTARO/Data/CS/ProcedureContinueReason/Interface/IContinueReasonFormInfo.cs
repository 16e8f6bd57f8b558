using System.Windows.Forms;

namespace GARTARO.Data.CS.ProcedureContinueReason.Interface
{
    /// <summary>
    /// What the continue-reason dialog hands back to its caller after it closes.
    /// </summary>
    public interface IContinueReasonFormInfo
    {
        DialogResult DialogResult { get; set; }

        /// <summary>The chosen reason flags (a boxed ContinueReasonKP or ContinueReasonRI).</summary>
        object ContinueReason { get; }

        string CustomText { get; }

        string FormulationText { get; }

        int SelectedReasonCount { get; }
    }
}
