/*
 * Folder handling for PDF report output: choosing a folder, opening it, validating a path, and
 * asking before creating a directory.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces
{
    public interface IGenerateReportInPDFExternal
    {
        /// <summary>
        /// Открыть окно выбора директории
        /// </summary>
        string OpenFolderDialog(string pathSave);

        string OpenFolder(string pathSave);

        bool ValidatePath(string pathSave);

        string AskAndCreateDirectory(string pathSave);
    }
}
