/*
 * Exposes package-level entry points over the base evrono Module's import, export, web-session and
 * data-process calls. Each passes a factory that builds bind_ama.Методы from the open connection,
 * together with the owner form and the current_manproc_id. Import and export also pass a callback,
 * so any form the base code produces is shown modally through ПоказатьМодально.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace valvinia.mod.evrono.binded
{
    public class Module : valvinia.mod.evrono.Module
    {
        public static void ImportPackage(string XMLFullFilePath, bool isLoad, string connection_string, Form owner, System.Guid current_manproc_id)
        {
            Import(
                XMLFullFilePath,
                isLoad,
                connection_string,
                (connection) => new valvinia.mod.evrono.bind_ama.Методы(owner, connection, current_manproc_id),
                (frm) =>
                {
                    // The lambda captures owner, so the dialog is parented to the caller's form
                    // when there is one.
                    ПоказатьМодально(frm, owner);
                });
        }

        public static void ExportPackage(string XMLFullFilePath, bool isLoad, string connection_string, Form owner, System.Guid current_manproc_id)
        {
            Export(
                XMLFullFilePath,
                false,
                connection_string,
                (connection) => new valvinia.mod.evrono.bind_ama.Методы(owner, connection, current_manproc_id),
                (frm) =>
                {
                    ПоказатьМодально(frm, owner);
                });
        }

        /// <summary>
        /// Parents the form only when an owner exists, centres it on screen, and blocks until it
        /// closes.
        /// </summary>
        private static void ПоказатьМодально(Form frm, Form owner)
        {
            if (owner != null)
            {
                frm.Owner = owner;
            }
            frm.StartPosition = FormStartPosition.CenterScreen;
            frm.ShowDialog();
        }

        public static ВебСессия ОткрытьВебСессиюPackage(string connection_string, Form owner, System.Guid current_manproc_id)
        {
            return ОткрытьВебСессию(connection_string, (connection) => new valvinia.mod.evrono.bind_ama.Методы(owner, connection, current_manproc_id));
        }

        public static List<string> EVRONODataProcessPackage(
            string connection_string
            )
        {
            // No owner form or procedure id exists here, so the factory receives null and
            // Guid.Empty.
            return EVRONODataProcess(connection_string, (connection) => new valvinia.mod.evrono.bind_ama.Методы(null, connection, System.Guid.Empty));
        }

    }
}
