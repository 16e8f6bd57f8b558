/*
 * Template for the report dialogs. Run records the target Guid, asks the subclass for a settings
 * model, applies the shared settings, and then lets the subclass show the dialog and returns its
 * result.
 */
using AmaCore;
using App.Formats2;
using Interop.Instruction;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace App.Storage
{
	[ComVisible(true)]
	public abstract class DialogHostBase
	{
		protected Form Owner;

		protected Guid ActiveRecordId;

		public DialogHostBase(Form owner)
		{
			Owner = null;
			Owner = owner;
		}

		public DialogResult Run(Guid recordId)
		{
			// Set before CreateDialogModel, which reads it to build the providers.
			ActiveRecordId = recordId;
			ReportSettings settings = CreateDialogModel();
			ConfigureModel(settings);
			return ShowDialog(settings);
		}

		protected void ConfigureModel(ReportSettings settings)
		{
			settings.SetCompact(true);
			settings.SetTitle(AppConfig.Instance().UserDataFolder());
			settings.SetSeparator(InstructionUrlHelper.GetUrl((InstructionUrlIds)22));
		}

		protected abstract ReportSettings CreateDialogModel();

		protected abstract DialogResult ShowDialog(ReportSettings settings);
	}
}
