/*
 * Configuration dialog for ItemRecord records. CreateDialogModel builds the settings with a
 * profile record provider, the item source registry and the config title string as footer, and
 * ShowDialog shows them modally in a ReportFactory form over Owner.
 */
using App.Adapters2;
using App.Data4;
using App.Formats2;
using App.Forms3;
using App.Items;
using App.Rendering;
using App.Resources;
using App.Storage;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class ConfigDialogHost : DialogHostBase
	{
		public ConfigDialogHost(Form owner)
			: base(owner)
		{
		}

		protected override ReportSettings CreateDialogModel()
		{
			Type recordType = typeof(ItemRecord);
			ReportSettings settings = new TypeReference(recordType);
			// Run stores the requested Guid in ActiveRecordId before calling this, so the provider
			// and registry use that record.
			settings.SetOwner(new ProfileRecordProvider(DbConnectionManager.Connection, ActiveRecordId));
			settings.SetFormatter(new ItemSourceRegistry(ActiveRecordId));
			settings.SetFooter(StringTable.ConfigDialogTitle());
			return settings;
		}

		protected override DialogResult ShowDialog(ReportSettings settings)
		{
			ReportFactory form = new ReportFactory(settings);
			return form.ShowDialog(Owner);
		}
	}
}
