/*
 * Declares four payment methods; values default to 0 through 3 by order.
 */
namespace OBVEVO.Analytics.RussianPost.Models
{
    public enum PaymentMethods
    {
        CASHLESS,
        STAMP,
        FRANKING,
        ONLINE_PAYMENT_MARK
    }
}
