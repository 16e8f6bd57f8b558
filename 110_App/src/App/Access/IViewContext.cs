/*
 * COM-visible view description: its record source, an ImportStrategy window, and an integer width
 * and height.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public interface IViewContext
    {
        IRecordSource Source();

        global::Contracts.ImportStrategy Window();

        int Width();

        int Height();
    }
}
