/*
 * Declares a COM-visible event delegate receiving a sender and TextValueEventArgs.
 */
using System.Runtime.InteropServices;

namespace Reports {
    [ComVisible(true)]
    public delegate void StatusHandler(object sender, TextValueEventArgs e);
}
