/*
 * Second picker source for the same ledger. GetOptions builds and caches the account options
 * exactly as PrimaryPickerSource does, including the single placeholder when there are no
 * accounts. The title and value defaults reuse PrimaryPickerSource's static pickers, and the
 * subtitle and note defaults open their own group search dialogs.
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
	public class SecondaryPickerSource : global::App.Adapters2.SettingsForm
	{
		private Guid sourceId;

		private global::App.Import2.SettingsStore[] options;

		public Guid GetSourceId()
		{
			return sourceId;
		}

		public void SetSourceId(Guid id)
		{
			sourceId = id;
		}

		public SecondaryPickerSource(Guid id)
		{
			options = null;
			SetSourceId(id);
		}

		public override global::App.Import2.SettingsStore[] GetOptions()
        {
            // Loaded only on the first call; later calls return the cached array even if the
            // accounts change.
            if (options == null)
            {
                global::DataSync.AccountDataSet workCaseDS = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(GetSourceId(), (IDbTransaction)null, (IDbConnection)null);
                options = workCaseDS.Accounts.Select((global::DataSync.AccountDataSet.AccountRow account) => {
                        global::App.Import2.SettingsStore obj = new global::App.Import2.SettingsStore(account.Email);
                        obj.WritePrimary(account.AccountId);
                        return obj;
                    }
                ).ToArray();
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
			return PrimaryPickerSource.PickFirstValue();
		}

		protected override string DefaultSubtitle()
		{
			// Opens a group search over Source20. OK returns the selected row's GroupName, and
			// cancel or close returns null. The cast requires the source to yield GroupRow items.
			SearchForm form = new SearchForm(new global::Dialogs2.ColumnSpec(global::App.Resources.StringTable.SubtitlePickerTitle(), new global::Dialogs2.ListSource[1]
			{
				global::Dialogs2.SourceCatalog.Source20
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
		/// Delegates to PrimaryPickerSource.PickObjectValue, so the returned option carries the
		/// account entry Id, or is null on cancel.
		/// </summary>
		protected override object DefaultValue()
		{
			return PrimaryPickerSource.PickObjectValue();
		}

		/// <summary>
		/// Works like DefaultSubtitle, but over Source22 with the note picker title.
		/// </summary>
		protected override string GetDefaultNote()
		{
			SearchForm form = new SearchForm(new global::Dialogs2.ColumnSpec(global::App.Resources.StringTable.NotePickerTitle(), new global::Dialogs2.ListSource[1]
			{
				global::Dialogs2.SourceCatalog.Source22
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
	}
}
