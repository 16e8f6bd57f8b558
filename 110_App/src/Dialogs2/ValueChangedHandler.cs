/*
 * COM-visible callback that receives the sender and a MessageEventArgs.
 */
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public delegate void ValueChangedHandler(object obj, MessageEventArgs e);
}
