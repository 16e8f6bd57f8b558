namespace App.Builders
{
    /// <summary>
    /// Job event for a stop, logged as an error by ReportLogger.
    /// </summary>
    public class StopEvent : global::App.Schema.ProgressTask { public StopEvent() { } }
}
