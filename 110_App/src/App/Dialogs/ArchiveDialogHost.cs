/*
 * Archive dialog for MeasureEntity records. CreateDialogModel builds the settings with a contact
 * record provider, the item source registry and the archive title string as footer, and ShowDialog
 * shows them modally in a ReportFactory form over Owner.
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
	public class ArchiveDialogHost : DialogHostBase
	{
		public ArchiveDialogHost(Form owner)
			: base(owner)
		{
		}

		protected override ReportSettings CreateDialogModel()
		{
			Type recordType = typeof(MeasureEntity);
			ReportSettings settings = new TypeReference(recordType);
			// ActiveRecordId was set by DialogHostBase.Run just before this call.
			settings.SetOwner(new ContactRecordProvider(DbConnectionManager.Connection, ActiveRecordId));
			settings.SetFormatter(new ItemSourceRegistry(ActiveRecordId));
			settings.SetFooter(StringTable.ArchiveDialogTitle());
			return settings;
		}

		protected override DialogResult ShowDialog(ReportSettings settings)
		{
			ReportFactory form = new ReportFactory(settings);
			return form.ShowDialog(Owner);
		}
	}
}
