/*
 * Declares worker request-packet calls: reading the view, Word output and printing, envelopes,
 * mail-out numbering, a first work date for a period, order dates, and template choice.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.WorkersPacketRequest
{
    public interface IWorkersPacketRequestExternal
    {
        string GetViewContent();

        void CloseForm();

        /// <summary>
        /// Here content comes first and the workers string second, while OpenRequestWordArgs below
        /// takes the document list first and content second.
        /// </summary>
        void OpenRequestWord(string content, string workersJson);

        void OpenRequestWordArgs(string documentlist, string content);

        void PrintRequest(string content, string workersJson);

        string GetLastMailOutNumber();

        void PrintEnvelopes(string envelopeJsonData);

        string GetFirstWorkDateForPeriod(string jsonDate);

        void AddToMailOut(string mailInfo);

        /// <summary>
        /// Several worker ids arrive packed into one string together with one order date.
        /// </summary>
        void SetWorkersOrderDate(string workerIds, string orderDate);

        /// <summary>
        /// The template is chosen by an int id.
        /// </summary>
        void OnSelectT8TemplateType(int templateId);
    }
}
