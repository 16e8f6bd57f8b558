namespace AmaCore
{
    /// <summary>
    /// Text helpers of the console; where OBVEVO.Common's StringUtils does the same, the call is
    /// handed on to it.
    /// </summary>
    public static class TextUtils
    {
        /// <summary>A sum or price as the reports write it: two decimals, thousands grouped.</summary>
        public static string FormatDouble(double value)
        {
            return OBVEVO.Common.StringUtils.FormatCurrency(value);
        }
    }
}
