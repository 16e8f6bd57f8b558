/*
 * Pairs an Identity of the Reports2 OrderLinks type with a PaymentSet Scope; PlanDetails and
 * PlanExtendedDetails hold both of these members too, with the same types.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class PlanLink
    {

        private global::Reports2.OrderLinks identity;
        public global::Reports2.OrderLinks Identity
        {
            get
            {
                return this.identity;
            }
            set
            {
                this.identity = value;
            }
        }

        private PaymentSet scope;
        public PaymentSet Scope
        {
            get
            {
                return this.scope;
            }
            set
            {
                this.scope = value;
            }
        }
    }
}
