/*
 * Holds a request's title and sender, plus an integer request type.
 */
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class RequestItemModel
    {
        public string Title { get; set; }
        public int RequestType { get; set; }
        public string Sender { get; set; }
    }
}
