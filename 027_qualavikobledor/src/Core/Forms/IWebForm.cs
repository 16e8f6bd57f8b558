using System;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace qualavik.obledor.Core.Forms
{
    /// <summary>
    /// The dialog as its page bridge sees it: UI-thread calls, closing with a result, and printing
    /// the shown page to PDF.
    /// </summary>
    public interface IWebForm
    {
        DialogResult DialogResult { get; set; }
        object Invoke(Delegate method);
        void Close();
        Task PrintPdfAsync(string path);
    }
}
