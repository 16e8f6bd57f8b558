/*
 * Declares string-only operations a view can call on its host: reading view content, closing,
 * opening or printing requests, printing envelopes from JSON, and recording mail-outs.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.WorkersNotification
{
    public interface IWorkersNotificationExternal
    {
        string GetViewContent();
        void CloseForm();
        void OpenRequestWord(string content);

        void OpenRequestWordArgs(string documentlist, string content);

        void PrintRequest(string content);

        string GetLastMailOutNumber();

        void PrintEnvelopes(string envelopeJsonData);

        string GetFirstWorkDateForPeriod(string jsonDate);

        void AddToMailOut(string mailInfo);
    }


}
