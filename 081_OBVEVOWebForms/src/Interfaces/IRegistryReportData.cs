/*
 * Registry report form calls: content, the review count text, OK with JSON, and close.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IRegistryReportData
    {
        void OkButton(string jsonString);
        string GetContent();
        void CloseButton();

        string GetCountReviewText();
    }
}
