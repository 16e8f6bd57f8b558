/*
 * An empty ProgressTask subtype, and the only one ReportLogger logs at info level.
 */
namespace App.Builders
{
    public class InfoEvent : global::App.Schema.ProgressTask { public InfoEvent() { } }
}
