/*
 * Click callback linked by TypeIdentifier to Office._CommandBarButtonEvents_ClickEventHandler.
 * CancelDefault is [In][Out], so a value the handler sets is copied back to the caller.
 */
using System.Runtime.InteropServices;

namespace Documents
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office._CommandBarButtonEvents_ClickEventHandler")]
    public delegate void CommandBarButtonClickHandler([In] [MarshalAs(UnmanagedType.Interface)] global::App.Items.b Ctrl, [In] [Out] ref bool CancelDefault);
}
