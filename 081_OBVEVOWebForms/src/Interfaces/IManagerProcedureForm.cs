using OBVEVO.WebForms.Model;
using System.Windows.Forms;

namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    /// Host form contract. Unlike the page bridges, it passes .NET types such as BwFormArgs and
    /// IWin32Window.
    /// </summary>
    public interface IManagerProcedureForm
    {
        /// <summary>
        /// Открыть КАД
        /// </summary>
        void OpenKadArbitr(string caseNumber);

        /// <summary>
        /// Открыть диалоговое окно
        /// </summary>
        void OpenModalBackgroundForm(BwFormArgs bwArgs);

        /// <summary>
        /// Удалить процедуру
        /// </summary>
        void DeleteProcedure();

        /// <summary>
        /// Пересоздать действия
        /// </summary>
        void ReCreateActions();

        void SetTabReady(string tabName);

        /// <summary>
        /// Gives callers an owner window for the dialogs they open.
        /// </summary>
        IWin32Window GetFormAsOwner();
    }
}
