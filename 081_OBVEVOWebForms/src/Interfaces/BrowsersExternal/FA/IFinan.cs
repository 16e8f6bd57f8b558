/*
 * Declares a report contract that is exposed to COM.
 */
using System.Runtime.InteropServices;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
{
    /// <summary>
    /// ComVisible exposes the interface to COM clients, and InterfaceIsDual lets them bind either
    /// by name through IDispatch or through the vtable, so reordering members changes the vtable
    /// layout.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IFinan
    {
        string GetContentForReport();

        void GenerateReport(string content, string results);

        void PushDiagrammArray(string data);
    }
}
