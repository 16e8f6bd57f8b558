/*
 * An empty ProgressTask subtype that ReportLogger logs at error level.
 */
namespace App.Builders
{
    public class PageEvent : global::App.Schema.ProgressTask { public PageEvent() { } }
}
