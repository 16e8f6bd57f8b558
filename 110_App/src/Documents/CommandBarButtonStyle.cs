/*
 * Button styles linked through TypeIdentifier to Office.MsoButtonStyle. The numbering has gaps, so
 * a value cannot be derived from its member's order.
 */
using System.Runtime.InteropServices;

namespace Documents
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoButtonStyle")]
    public enum CommandBarButtonStyle
    {
        None = 0,
        IconOnly = 1,
        TextOnly = 2,
        IconAndText = 3,
        Caption = 7,
        CaptionAndIcon = 11,
        Default = 14,
        DefaultBold = 15,
    }
}
