using AmaCore;
using DebtorProcedures;

namespace Licensing
{
    internal static class RequestExtensions
    {
        public static ItemRecord OrEmpty(ItemRecord d)
        {
            if (d == null)
            {
                return new ItemRecord();
            }
            return d;
        }

        public static ItemRecord WithF(this ItemRecord d, string forceOperatorLatName)
        {
            if (!string.IsNullOrEmpty(forceOperatorLatName.Trim()))
            {
                d.Owner = forceOperatorLatName.Trim();
            }
            return d;
        }

        public static ItemRecord WithE(this ItemRecord d, string domain)
        {
            if (!string.IsNullOrEmpty(domain.Trim()))
            {
                d.Remarks = domain.Trim();
            }
            return d;
        }

        public static ItemRecord WithSecondF(this ItemRecord d, string domain)
        {
            if (!string.IsNullOrEmpty(domain.Trim()))
            {
                d.Contact = domain.Trim();
            }
            return d;
        }

        public static ItemRecord WithG(this ItemRecord d, string domain)
        {
            if (!string.IsNullOrEmpty(domain.Trim()))
            {
                d.Region = domain.Trim();
            }
            return d;
        }

        public static ItemRecord WithI(this ItemRecord d, string domain)
        {
            if (!string.IsNullOrEmpty(domain.Trim()))
            {
                d.Source = domain.Trim();
            }
            return d;
        }

        public static ItemRecord WithH(this ItemRecord d, string domain)
        {
            if (!string.IsNullOrEmpty(domain.Trim()))
            {
                d.Zone = domain.Trim();
            }
            return d;
        }

        public static string Serialize(this ItemRecord data)
        {
            return CommonHelpers.EncryptText(JsonHelper.Serialize<ItemRecord>(data));
        }
    }
}
