/*
 * Builds dialog options for a debtor and shows the debtor-info edit form. On OK it registers the
 * edit with ControlPersonCache and saves the model through InfoSaver. It also turns stored
 * procedure rows or JSON into InfoAboutFADebtorPhysicalModel. In EditAndSave, ShowEditDialog
 * returns the edited model or null, and only a non-null result is processed and saved. LoadInfo,
 * FromRecord and FromJson fall back to CreateNew, so they return a fresh model when there is
 * nothing to read.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;
using OBVEVO.Domain.FA;
using static App.Resources.StringTable;

namespace Persistence
{
	public class ProcedureDialogService
	{
		readonly static log4net.ILog logger = log4net.LogManager.GetLogger(typeof(ProcedureDialogService));

		#region Show

		/// <summary>
		/// IsRIOrUD is true only when the guid equals the enum guid of OwnershipType2.RI or
		/// OwnershipType2.UD; EditAndSave uses it to pick the document code.
		/// </summary>
		public static DebtorPhysicalInfoForm.InfoFormState BuildOptions(
			Guid aDebtor
		)
		{
			return new DebtorPhysicalInfoForm.InfoFormState
			{
				IsRIOrUD
					= aDebtor == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.RI)
					|| aDebtor == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.UD)
				,
			};
		}

		public static InfoAboutFADebtorPhysicalModel ShowEditDialog(
			InfoAboutFADebtorPhysicalModel aInfo
			, DebtorPhysicalInfoForm.InfoFormState aState = null
			, IWin32Window aOwner = null
		)
		{
			using (DebtorPhysicalInfoForm form = new DebtorPhysicalInfoForm(aInfo, aState))
			{
				form.ShowDialog(aOwner);
				// Any result other than OK, including closing the window, yields null, which
				// EditAndSave treats as cancel.
				if (form.DialogResult == DialogResult.OK)
				{
					return form.GetModel();
				}
				return null;
			}
		}

		public static void SaveInfo(
			Guid aDebtor
			, InfoAboutFADebtorPhysicalModel aInfo
		)
		{
			global::App.Mail.Tracking.InfoSaver.Save(aDebtor, aInfo, null);
		}

		/// <summary>
		/// Вызов диалогового окна и сохранение введённых данных
		/// </summary>
		public static InfoAboutFADebtorPhysicalModel EditAndSave(
			Guid aDebtor
			, InfoAboutFADebtorPhysicalModel aInfo
			, DebtorPhysicalInfoForm.InfoFormState aState = null
			, IWin32Window aOwner = null
		)
		{
			InfoAboutFADebtorPhysicalModel info = ShowEditDialog(aInfo, aState, aOwner);

			if (info != null)
			{
				// A null state counts as not RI/UD, so the plain DebtorInfo code is used.
				if (aState != null && aState.IsRIOrUD)
				{
					global::App.Calendar2.ControlPersonCache.GetInstance().ProcessById(global::App.Data4.DbConnectionManager.Connection, aDebtor, global::App.Calendar2.DocumentCode.DebtorInfoRIOrUD, null);
				}
				else
				{
					global::App.Calendar2.ControlPersonCache.GetInstance().ProcessById(global::App.Data4.DbConnectionManager.Connection, aDebtor, global::App.Calendar2.DocumentCode.DebtorInfo, null);
				}

				SaveInfo(aDebtor, info);
			}

			return info;
		}

		public static InfoAboutFADebtorPhysicalModel CreateNew()
		{
			return new InfoAboutFADebtorPhysicalModel();
		}

		#endregion

		#region Parse...

		public static InfoAboutFADebtorPhysicalModel FromRecord(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow aRow)
		{
			InfoAboutFADebtorPhysicalModel значение =
				aRow != null
				&& !aRow.IsJsonDataNull()
					? FromJson(aRow.JsonData)
					: null;

			// Covers a null row, a null JsonData column, and JSON text that deserializes to null.
			return значение ?? CreateNew();
		}

		public static InfoAboutFADebtorPhysicalModel LoadInfo(Guid aModelGuid)
		{
			// An empty guid skips the database and gives a new model. A lookup with no rows passes
			// null to FromRecord, which also yields a new model.
			if (aModelGuid == default(Guid))
			{
				return CreateNew();
			}

			return FromRecord(
				global::DataSync.ProcedureService.LoadByIdentifier(aModelGuid).ManagerProcedure
				.FirstOrDefault()
			);
		}

		public static string[] GetHeaders()
		{
			return new[] { NoneText(), HeaderVariant1(), HeaderVariant2() };
		}

		public static string[] GetAlternateHeaders()
		{
			return new[] { NoneText(), AlternateHeaderVariant1(), AlternateHeaderVariant2() };
		}

		public static InfoAboutFADebtorPhysicalModel FromJson(string aJsonData)
		{
			try
			{
				if (string.IsNullOrEmpty(aJsonData))
				{
					return CreateNew();
				}

				return JsonConvert.DeserializeObject<InfoAboutFADebtorPhysicalModel>(aJsonData);
			}
			catch (Exception e)
			{
				logger.Error(DeserializationErrorMessage(), e);
				// Malformed JSON is logged and replaced by an empty model instead of propagating
				// the exception.
				return CreateNew();
			}
		}
		#endregion
	}
}
