using System.Runtime.InteropServices;

namespace GARTARO.ProcedureStatus.Interfaces
{
    /// <summary>
    /// The calls the procedure status page makes on its host form.
    /// </summary>
    [ComVisible(true)]
    public interface IProcedureStatusExternal
    {
        string GetContent();

        string GetNewEfrsbText(string modelJson);

        string IsProcedureRD();

        string OpenEfrsbMessageDataForm(string modelJson);

        void CloseForm();

        void SaveForm(string procedureFinishDataJson, bool closeAfterSave);

        void SendStatistic(int markNumber);
    }
}
