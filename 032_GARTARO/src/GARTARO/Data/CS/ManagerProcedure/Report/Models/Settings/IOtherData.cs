namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// The "other information" section switches of the manager's report for one procedure type
    /// (OtherDataKP, OtherDataN, ...); ManagerReportData holds the one for its procedure.
    /// </summary>
    public interface IOtherData
    {
    }
}
