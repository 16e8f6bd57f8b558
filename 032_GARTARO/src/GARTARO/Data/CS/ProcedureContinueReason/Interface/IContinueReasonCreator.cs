using System;

namespace GARTARO.Data.CS.ProcedureContinueReason.Interface
{
    /// <summary>
    /// Builds the petition wording for the continue reasons of one procedure type.
    /// </summary>
    public interface IContinueReasonCreator
    {
        string GetTextByContinueReason(Enum reason, string customFormulation = null, string separator = ", ");
    }
}
