/*
 * Fonts offered for report previews, stored as a byte and each tagged with a
 * CustomeFontTypeAttribute.
 */
namespace OBVEVO.Domain.ManagerReportPreview
{
    /// <summary>
    /// Values start at 1, so default(CustomeFontType), which is 0, matches no member and carries no
    /// attribute.
    /// </summary>
    public enum CustomeFontType : byte
    {
        [CustomeFontType("Times New Roman")]
        TimesNewRoman = 1,

        [CustomeFontType("Arial")]
        Arial = 2
    }
}
