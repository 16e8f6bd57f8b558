/*
 * Opens a modal HTML-backed dialog chosen by the runtime type of the model passed in, and returns
 * the edited model or null. For each supported model type it wraps the model and the IМетоды
 * bridge in a matching external object, builds the form from that object and the path of its HTML
 * page, and shows the form modally. Once the form closes, it reads the model back from the
 * external object, not from the form. The form is disposed at the end of its using block, but the
 * external object outlives it, so its Model, which a save may have replaced, can still be read.
 */
using valvinia.mod.obledor.bind_gartaro;
using qualavik.obledor.Model;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace qualavik.obledor.Forms
{
    internal static class FromBuilder
    {
        private const string DEBTOR_FORM_NAME = "debtorRequisites.html";
        private const string MANAGER_FORM_NAME = "managerRequisites.html";
        private const string SPECIAL_ACCOUNT_NAME = "accountApplication.html";

        private const string ADD_PROCEDURE_NAME = "addProcedure.html";

        /// <summary>
        /// Resolves a page in the html folder beside the executing assembly, e.g.
        /// "debtorRequisites.html" becomes &lt;assembly folder&gt;\html\debtorRequisites.html.
        /// </summary>
        private static string GetPath(string formName)
        {
            return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "html", formName);
        }

        internal static T OpenFormDialog<T>(T model, IМетоды ama, IWin32Window owner = null) where T : class
        {
            // Matches on runtime type, so a null model or a model of any other type falls through
            // to return null.
            switch (model)
            {
                case DebtorInfoModel debtorModel:
                    {
                        var debtorInfoExternal = new DebtorInfoExternal(debtorModel, ama);
                        using (var formDebtorInfo = new FormDebtorInfo(debtorInfoExternal, GetPath(DEBTOR_FORM_NAME)))
                        {
                            if (formDebtorInfo.ShowDialog(owner) == DialogResult.OK)
                                return debtorInfoExternal.Model as T;
                        }
                    }
                    break;
                case ManagerInfoModel managerInfoModel:
                    {
                        var managerInfoExternal = new ManagerInfoExternal(managerInfoModel, ama);
                        using (var formManagerInfo = new FormManagerInfo(managerInfoExternal, GetPath(MANAGER_FORM_NAME)))
                        {
                            if (formManagerInfo.ShowDialog(owner) == DialogResult.OK)
                                return managerInfoExternal.Model as T;
                        }
                    }
                    break;
                case SpecialAccoutAppModel specialAccoutAppModel:
                    {
                        var specialAccountExternal = new SpecialAccountAppExternal(specialAccoutAppModel, ama);
                        using (var formManagerInfo = new FormSpecialAccoutApp(specialAccountExternal, GetPath(SPECIAL_ACCOUNT_NAME)))
                        {
                            // Unlike the other cases, the dialog result is ignored here: the model
                            // is returned even when the dialog closes without OK.
                            formManagerInfo.ShowDialog(owner);
                            return specialAccountExternal.Model as T;
                        }
                    }
                case ProcedureAppModel procedureAppModel:
                    {
                        var specialAccountExternal = new AddProcedureExternal(procedureAppModel, ama);
                        using (var formManagerInfo = new FormAddProcedure(specialAccountExternal, GetPath(ADD_PROCEDURE_NAME)))
                        {
                            if (formManagerInfo.ShowDialog(owner) == DialogResult.OK)
                                return specialAccountExternal.Model as T;
                        }
                    }
                    break;
            }

            return null;
        }
    }
}
