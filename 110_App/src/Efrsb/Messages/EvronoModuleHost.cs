/*
 * Static entry points that give the base Module's import, export, web-session and data-processing
 * routines a factory, which builds an EvronoMailMethod for each connection the Module supplies.
 * Import and export also pass ShowForm, so the module's dialogs open modally over the caller's
 * form.
 */
using valvinia.mod.evrono;
using System;
using System.Windows.Forms;
using valvinia.db;

namespace Efrsb.Messages
{
    public class EvronoModuleHost : Module
    {
        public static void ImportDocuments(string anHostProcID, bool v2, string settings, Form f, Guid Host)
        {
            Module.Import(anHostProcID, v2, settings, (i) => { return new EvronoMailMethod(f, i, Host); }, (form) => { EvronoModuleHost.ShowForm(form, f); });
        }

        public static void ExportDocuments(string anHostProcID, bool v2, string settings, Form f, Guid Host)
        {
            Module.Export(anHostProcID, false, settings, (i) => { return new EvronoMailMethod(f, i, Host); }, (form) => { EvronoModuleHost.ShowForm(form, f); });
        }

        /// <summary>
        /// Sets the owner only when one is given, centres the dialog on screen and blocks until it
        /// closes.
        /// </summary>
        private static void ShowForm(Form form, Form owner)
        {
            if (owner != null)
            {
                form.Owner = owner;
            }

            form.StartPosition = FormStartPosition.CenterScreen;
            form.ShowDialog();
        }

        public static Module.ВебСессия OpenWebSession(string procedureId, Form owner, Guid hostId)
        {
            return Module.ОткрытьВебСессию(procedureId, (i) => new EvronoMailMethod(owner, i, hostId));
        }

        public static System.Collections.Generic.List<string> ProcessEvronoData(string data)
        {
            return Module.EVRONODataProcess(data, (i) => new EvronoMailMethod(null, i, Guid.Empty));
        }
    }
}
