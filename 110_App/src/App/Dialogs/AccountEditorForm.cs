/*
 * Opens the account editor dialog for the active record's ledger. CreateDialogModel picks a
 * default account option with Run. It then builds report settings whose owner is an
 * AccountLinkedSession carrying that option and whose formatter is an ItemEditorProvider for the
 * same id. ShowDialog shows these settings in a SummaryReportFactory over the owner form.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using App.Storage;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class AccountEditorForm : DialogHostBase
	{
		public AccountEditorForm(Form owner)
			: base(owner)
		{
		}

		/// <summary>
		/// Prefers the option whose primary text equals, case-sensitively, the Email of the first
		/// account in group 1. With no such account or no matching option it falls back to the
		/// first option. LoadItems never returns an empty array, so the result is not null.
		/// </summary>
		protected global::App.Import2.SettingsStore Run(Guid caseId)
		{
			global::DataSync.AccountDataSet.AccountRow selectedCase = FindDefaultAccount(caseId);
			global::App.Import2.SettingsStore[] items = LoadItems(caseId);
			global::App.Import2.SettingsStore[] source = items;
			global::App.Import2.SettingsStore result;
			if (selectedCase == null)
			{
				result = source.FirstOrDefault();
			}
			else
			{
				global::App.Import2.SettingsStore match = source.FirstOrDefault((global::App.Import2.SettingsStore T) => Operators.CompareString(T.ReadPrimaryText(), selectedCase.Email, TextCompare: false) == 0);
				if (match != null)
				{
					result = match;
				}
				else
				{
					result = source.FirstOrDefault();
				}
			}
			return result;
		}

		private global::DataSync.AccountDataSet.AccountRow FindDefaultAccount(Guid caseId)
        {
            global::DataSync.AccountDataSet workCaseDS = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(caseId, (IDbTransaction)null, (IDbConnection)null);
            foreach (global::DataSync.AccountDataSet.AccountRow item in workCaseDS.Accounts)
            {
                // Accounts with a null group are skipped, and the first one with group value 1
                // wins.
                if (!item.IsAccountGroupNull() && item.AccountGroup == 1)
                {
                    return item;
                }
            }
            return null;
        }


        /// <summary>
        /// Reloads the ledger's accounts, apart from FindDefaultAccount, and maps each to an option
        /// with Email as text and AccountId as the primary value. An empty table gives one
        /// placeholder option.
        /// </summary>
        public static global::App.Import2.SettingsStore[] LoadItems(Guid caseId)
        {
			global::DataSync.AccountDataSet.AccountTable accounts = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(caseId, (IDbTransaction)null, (IDbConnection)null).Accounts;
			global::App.Import2.SettingsStore[] array = accounts.Select((global::DataSync.AccountDataSet.AccountRow T) => {
                    global::App.Import2.SettingsStore store = new global::App.Import2.SettingsStore(T.Email);
                    store.WritePrimary(T.AccountId);
                    return store;
                }
			).ToArray();
            if (array.Count() == 0)
            {
                array = new global::App.Import2.SettingsStore[1]
                {
                    new global::App.Import2.SettingsStore(global::App.Resources.StringTable.NoAccountsText())
                };
            }
            return array;
        }

		protected override global::App.Formats2.ReportSettings CreateDialogModel()
        {
            // ActiveRecordId serves as the ledger id for the session and also as the id for the
            // editor's pickers.
            global::App.Import2.SettingsStore nsrByDefault = Run(base.ActiveRecordId);
            global::App.Formats2.ReportSettings collection = new global::App.Formats2.ReportSettings();
            collection.SetOwner(new global::App.Rendering.AccountLinkedSession(global::App.Data4.DbConnectionManager.Connection, base.ActiveRecordId, nsrByDefault));
            collection.SetFormatter(new ItemEditorProvider(base.ActiveRecordId));
            collection.SetFooter(global::App.Resources.StringTable.AccountEditorTitle());
            return collection;
        }

        protected override DialogResult ShowDialog(global::App.Formats2.ReportSettings settings)
		{
			global::App.Forms3.SummaryReportFactory dialog = new global::App.Forms3.SummaryReportFactory(settings);
			return dialog.ShowDialog(Owner);
		}
	}
}
