/*
 * Report dialog for BasicEntity records. CreateDialogModel builds the settings with an invoice
 * record provider, the item source registry and the report title string as footer, and ShowDialog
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
	public class ReportDialogHost : DialogHostBase
	{
		public ReportDialogHost(Form owner)
			: base(owner)
		{
		}

		protected override ReportSettings CreateDialogModel()
		{
			Type recordType = typeof(BasicEntity);
			ReportSettings settings = new TypeReference(recordType);
			// Run sets ActiveRecordId before this is called, so both objects get the requested
			// record's Guid.
			settings.SetOwner(new InvoiceRecordProvider(DbConnectionManager.Connection, ActiveRecordId));
			settings.SetFormatter(new ItemSourceRegistry(ActiveRecordId));
			settings.SetFooter(StringTable.ReportDialogTitle());
			return settings;
		}

		protected override DialogResult ShowDialog(ReportSettings settings)
		{
			ReportFactory form = new ReportFactory(settings);
			return form.ShowDialog(Owner);
		}
	}
}
