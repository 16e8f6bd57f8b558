/*
 * Declares a string data event and import, export and sign operations, each taking an IMethod link
 * and returning a Form.
 */
using valvinia.mod.evrono;
using System.Windows.Forms;

namespace valvinia.evrono.Interfaces
{
    public delegate void DataEvent(string data);
    public interface IABEDO
    {
        event DataEvent data;
        Form Import(string FileSrc, IMethod Связь_с_LORDATEC);
        Form Export(string FilePath, IMethod Связь_с_LORDATEC);
        Form Sign(IMethod Связь_с_LORDATEC);
    }
}
