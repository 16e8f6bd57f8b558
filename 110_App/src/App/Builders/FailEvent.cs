/*
 * An empty ProgressTask subtype that ReportLogger logs at error level.
 */
namespace App.Builders
{
    public class FailEvent : global::App.Schema.ProgressTask { public FailEvent() { } }
}
