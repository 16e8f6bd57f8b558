/*
 * Loads, edits and saves per-procedure EFRSB message settings, which are kept as JSON on the
 * procedure record. FromRecord and FromJson turn stored text into a settings object and fall back
 * to defaults. EditSettings shows the dialog and writes the result back through ProcedureService
 * only when the user confirms.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Efrsb;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace App.Storage
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class EfrsbSettingsStore
	{
		public static log4net.ILog logger = log4net.LogManager.GetLogger(typeof(EfrsbSettingsStore));
		public EfrsbSettingsStore()
		{
		}

		/// <summary>
		/// Returns the dialog's settings on OK and null on any other result; the using block
		/// disposes the dialog either way.
		/// </summary>
		public static EfrsbMessageSettingsInfo ShowSettingsDialog(EfrsbMessageSettingsInfo settings, IWin32Window owner = null)
		{
			using (EfrsbMessageSettingsDialog dialog = new EfrsbMessageSettingsDialog(settings))
			{
				if (dialog.ShowDialog(owner) == DialogResult.OK)
				{
					return dialog.Settings();
				}
				return null;
			}
		}

		public static void SaveSettings(Guid procedureId, EfrsbMessageSettingsInfo settings)
		{
			ProcedureService.UpdateNote(procedureId, settings.GetJson());
		}

		/// <summary>
		/// A cancelled dialog returns null and leaves the stored settings unchanged.
		/// </summary>
		public static EfrsbMessageSettingsInfo EditSettings(Guid procedureId, EfrsbMessageSettingsInfo settings, IWin32Window owner = null)
		{
			EfrsbMessageSettingsInfo edited = EfrsbSettingsStore.ShowSettingsDialog(settings, owner);
			if (edited != null)
			{
				EfrsbSettingsStore.SaveSettings(procedureId, edited);
			}
			return edited;
		}

		public static EfrsbMessageSettingsInfo CreateDefault()
		{
			EfrsbMessageSettingsInfo result = new EfrsbMessageSettingsInfo();
			return result;
		}

		/// <summary>
		/// A null or empty settings column yields default settings instead of an error.
		/// </summary>
		public static EfrsbMessageSettingsInfo FromRecord(ManagerProcedureDataSet.ManagerProcedureRow record)
		{
			EfrsbMessageSettingsInfo result;
			if (record.IsEfrsbSettingsNull() || string.IsNullOrEmpty(record.EfrsbSettings))
			{
				result = EfrsbSettingsStore.CreateDefault();
			}
			else
			{
				result = EfrsbSettingsStore.FromJson(record.EfrsbSettings);
			}
			return result;
		}

		/// <summary>
		/// Malformed JSON is logged and replaced by default settings instead of throwing to the
		/// caller.
		/// </summary>
		public static EfrsbMessageSettingsInfo FromJson(string json)
		{
			EfrsbMessageSettingsInfo result;
			try
			{
				result = JsonConvert.DeserializeObject<EfrsbMessageSettingsInfo>(json);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				EfrsbSettingsStore.logger.Error(StringTable.SettingsDeserializeErrorText(), error);
				ProjectData.ClearProjectError();
				result = EfrsbSettingsStore.CreateDefault();
			}
			return result;
		}
	}
}
