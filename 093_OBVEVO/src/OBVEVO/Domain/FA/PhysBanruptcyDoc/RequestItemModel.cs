/*
 * Describes one request item by title, sender and an integer request type, all freely settable
 * with no validation.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class RequestItemModel
    {
        public string Title { get => _Title; set => _Title = value; }
        public int RequestType { get => _RequestType; set => _RequestType = value; }
        public string Sender { get => _Sender; set => _Sender = value; }

        private string _Title;
        private int _RequestType;
        private string _Sender;
    }
}
