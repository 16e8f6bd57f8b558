/*
 * Bar positions linked through TypeIdentifier to Office.MsoBarPosition, running from None at 0 to
 * Popup at 6.
 */
using System.Runtime.InteropServices;

namespace Documents
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoBarPosition")]
    public enum CommandBarPosition
    {
        None = 0,
        Left = 1,
        Top = 2,
        Right = 3,
        Bottom = 4,
        Floating = 5,
        Popup = 6,
    }
}
