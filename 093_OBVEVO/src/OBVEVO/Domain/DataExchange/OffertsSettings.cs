/*
 * Holds two independent acceptance flags, both false until set. The private fields carry the Is
 * prefix while the public properties do not.
 */
namespace OBVEVO.Domain.DataExchange
{
    public class OffertsSettings
    {
        private bool IsAcceptedDatamart;
        private bool IsAcceptedGaltenor;

        public bool AcceptedDatamart
        {
            get { return this.IsAcceptedDatamart; }
            set { this.IsAcceptedDatamart = value; }
        }

        public bool AcceptedGaltenor
        {
            get { return this.IsAcceptedGaltenor; }
            set { this.IsAcceptedGaltenor = value; }
        }
    }
}
