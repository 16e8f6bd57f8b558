/*
 * Picker source for a ledger's input controls. GetOptions lists the ledger's accounts as options,
 * and the three Default overrides each open a modal search dialog and return the user's choice.
 * The option array is loaded on the first call and then cached, so later account changes do not
 * show up in the same instance. The static pick methods are shared with SecondaryPickerSource.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Search;

namespace App.Commit
{
	[ComVisible(true)]
	public class PrimaryPickerSource : global::App.Adapters2.EntryForm
	{
		private Guid sourceId;

		/// <summary>
		/// Null until GetOptions first runs; the constructor resets it, so each instance loads its
		/// own list.
		/// </summary>
		private global::App.Import2.SettingsStore[] options;

		public Guid GetSourceId()
		{
			return sourceId;
		}

		public void SetSourceId(Guid id)
		{
			sourceId = id;
		}

		public PrimaryPickerSource(Guid id)
		{
			options = null;
			SetSourceId(id);
		}

		public override global::App.Import2.SettingsStore[] GetOptions()
        {
            if (options == null)
            {
                // Loaded with no transaction or connection, apart from any open session.
                global::DataSync.AccountDataSet workCaseDS = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(GetSourceId(), (IDbTransaction)null, (IDbConnection)null);
                options = workCaseDS.Accounts.Select((global::DataSync.AccountDataSet.AccountRow account) => {
                        // Each option shows the account Email and carries its AccountId as the
                        // primary value.
                        global::App.Import2.SettingsStore obj = new global::App.Import2.SettingsStore(account.Email);
                        obj.WritePrimary(account.AccountId);
                        return obj;
                    }
                ).ToArray();
                // An empty account table yields one placeholder option with no primary value, so
                // callers always get a non-empty array.
                if (options.Count() == 0)
                {
                    options = new global::App.Import2.SettingsStore[1]
                    {
                        new global::App.Import2.SettingsStore(global::App.Resources.StringTable.NoAccountsText())
                    };
                }
            }
            return options;
        }
		
		protected override string DefaultTitle()
		{
			return PickFirstValue();
		}

		protected override string DefaultSubtitle()
		{
			return PickSecondValue();
		}

		protected override object DefaultValue()
		{
			return PickObjectValue();
		}

		/// <summary>
		/// Shows a contact search dialog over the default source. OK returns the selected contact's
		/// DisplayName, and any other result returns null. The selected item is cast to ContactRow,
		/// so the source must yield that row type.
		/// </summary>
		public static  string PickFirstValue()
        {
            SearchForm form = new SearchForm(new global::Dialogs2.ColumnSpec(global::App.Resources.StringTable.ContactPickerTitle(), new global::Dialogs2.ListSource[1]
            {
                global::Dialogs2.SourceRegistry.DefaultSource
            }, global::Dialogs2.RecordState.Clean));
            string result;
            if (form.ShowDialog() == DialogResult.OK)
            {
                result = ((global::CreditorRegistry.BankContactCollection.ContactRow)form.CurrentPresenter().SelectedItem()).DisplayName;
            }
            else
            {
                result = null;
            }
            return result;
        }

		/// <summary>
		/// Follows the same pattern as PickFirstValue for groups: it returns the selected
		/// GroupName, or null on cancel.
		/// </summary>
		public static string PickSecondValue()
		{
			SearchForm form = new SearchForm(new global::Dialogs2.ColumnSpec(global::App.Resources.StringTable.GroupPickerTitle(), new global::Dialogs2.ListSource[1]
			{
				global::Dialogs2.SourceCatalog.Source21
			}, global::Dialogs2.RecordState.Clean));
			string result;
			if (form.ShowDialog() == DialogResult.OK)
			{
				result = ((global::DataSync.AccountDataSet.GroupRow)form.CurrentPresenter().SelectedItem()).GroupName;
			}
			else
			{
				result = null;
			}
			return result;
		}

        /// <summary>
        /// On OK, wraps the chosen account entry as an option labelled by formatting its Bank and
        /// Number with LocalText377, with the entry Id as the primary value; cancel returns null.
        /// </summary>
        public static  object PickObjectValue()
        {
            SearchForm form = new SearchForm(new global::Dialogs2.ColumnSpec(global::App.Resources.StringTable.AccountPickerTitle(), new global::Dialogs2.ListSource[1]
            {
                global::Dialogs2.SourceCatalog.Source23
            }, global::Dialogs2.RecordState.Clean));
            object result;
            if (form.ShowDialog() == DialogResult.OK)
            {
                global::CreditorRegistry.AccountSet.AccountEntry entry = (global::CreditorRegistry.AccountSet.AccountEntry)form.CurrentPresenter().SelectedItem();
                global::App.Import2.SettingsStore obj = new global::App.Import2.SettingsStore(string.Format(global::App.Resources.StringTable.LocalText377(), entry.Bank, entry.Number));
                obj.WritePrimary(entry.Id);
                result = obj;
            }
            else
            {
                result = null;
            }
            return result;
        }

	}
}
