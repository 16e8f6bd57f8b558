namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Container for procedures with deposit.
    /// </summary>
    [Obsolete("TODO: удалить этот контейнер")]
    public class ProcedureWithDeposit
    {
        /// <summary>
        /// Lower-case name is the serialized member name, since it carries no JsonProperty
        /// attribute.
        /// </summary>
        public List<ProcedureDepositInfoModel> procedureList { get; set; }
    }
}
