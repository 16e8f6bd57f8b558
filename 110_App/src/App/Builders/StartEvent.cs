namespace App.Builders
{
    /// <summary>
    /// Job event for the start of a run, logged as an error by ReportLogger.
    /// </summary>
    public class StartEvent : global::App.Schema.ProgressTask { public StartEvent() { } }
}
