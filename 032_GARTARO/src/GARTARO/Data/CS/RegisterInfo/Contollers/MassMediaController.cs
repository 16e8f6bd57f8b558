/*
 * Prepares and stores the newspaper publication details of a manager procedure. GetModel loads the
 * publication for a procedure and adjusts it for display. OpenNewspapers lets the user replace its
 * newspaper through a lookup dialog, UpdatePublication writes the edited values back, and
 * AddToLogs records the resulting procedure row in the action log. FormModel turns a publication
 * into a new register entry without saving it. All methods are static and keep no state between
 * calls.
 */
using GARTARO.Data.CS.ActionLog.Controllers;
using GARTARO.Data.CS.RegisterInfo.BO;
using GARTARO.Data.CS.RegisterInfo.Models;
using GARTARO.NameDeclension.Core;
using MorpherDeclension = GARTARO.NameDeclension.Core.MorpherDeclension;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Logs;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.UIBase.Lookup;
using OBVEVO.UIBase.Lookup.StandartLookup;
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.RegisterInfo.Contollers
{
    public class MassMediaController
	{
        /// <summary>
        /// Получить модель для отображения
        /// </summary>
        /// <param name="manprocId"></param>
        public static MassMediaPublicationModel GetModel(Guid manprocId)
        {
            // Null is returned unchanged when no publication exists for the procedure, so callers
            // must check the result.
            MassMediaPublicationModel model = MassiveRegisterBO.GetPublicationByManProc(manprocId);
            if (model != null)
            {
                string procedureName = model.ProcedureName;
                // Only these three procedure names get the debtor name put into the dative case;
                // for any other procedure the name stays as loaded. The comparison is exact and
                // case-sensitive.
                if (procedureName.Equals("Умерший должник") || procedureName.Equals("Реализация имущества") || procedureName.Equals("Реструктуризация долгов"))
                {
                    string debtorName = model.DebtorName;
                    bool debtorSex = model.Sex;
                    // The declension helper receives the inverted Sex value, and the declined form
                    // replaces the loaded name in the model.
                    model.DebtorName = MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(debtorName, Padezh.Dative, !debtorSex);
                }
                // An empty newspaper identifier means none was chosen yet, so a fixed default
                // title and identifier are filled in; a publication that already has a newspaper
                // keeps it.
                if (model.NewspaperId == Guid.Empty)
                {
                    model.NewspaperTitle = "«Коммерсантъ»";
                    model.NewspaperId = Guid.Parse("00000095-0000-0000-0000-000000000000");
                }
            }
            return model;
        }

		/// <summary>
		/// Открытие формы отображения газет
		/// </summary>
		public static MassMediaPublicationModel OpenNewspapers(MassMediaPublicationModel modelWithoutNewspaper,
																IWin32Window owner = null)
		{
			LookupFilter[] filters = { LFilters.ContactsPress };
			var settings = new LookupSettings(@"Выбор газеты", filters, TypeLookup.Lookup);
			var lookup = new FormLookup(settings);
			// On OK the passed model itself is changed, because the local variable below refers to
			// the same object. On cancel or close it is returned untouched.
			if (lookup.ShowDialog(owner) == DialogResult.OK)
			{
				MassMediaPublicationModel model = modelWithoutNewspaper;
				ContactRow row = lookup.MyState.get_SelectRows(true).Cast<ContactRow>().FirstOrDefault();
				model.NewspaperId = row.contact_id;
				// The short contact name is used when present; when it is null or empty the full
				// contact name is used instead.
				model.NewspaperTitle = String.IsNullOrEmpty(row.shortname) ? row.ContactFullName : row.shortname;
				return model;
			}
			return modelWithoutNewspaper;
		}

        /// <summary>
        /// Builds a new register entry from a publication with a fresh Id, the current local time,
        /// a fixed appointment text and the procedure's short name as ProcedureName.
        /// </summary>
        public static MassiveRegisterModel FormModel(MassMediaPublicationModel publication)
        {
            return new MassiveRegisterModel
            {
                Id = Guid.NewGuid(),
                Date = DateTime.Now,
                DebtorName = publication.DebtorName,
                ProcedureName = publication.ShortName,
                Appointment = "Публикация сведений о введении процедуры в газете",
                ManProcID = publication.ManProcId,
            };
        }

        public static void UpdatePublication(MassMediaPublicationModel publication, Guid userId = new Guid())
        {
            if (publication != null)
            {
                var managerProcedure = ManagerProcedureBO.GetByManProcId(publication.ManProcId);
                ManagerProcedureRow manproc = managerProcedure.ManagerProcedure.FirstOrDefault();
            }
            else
            {
                return;
            }
            DateTime? publicationDate;
            // A default DateTime value means no date was entered, so it is stored as null, while
            // any real date is written as is.
            if (publication.PublicationDate == default(DateTime))
            {
                publicationDate = null;
            }
            else
            {
                publicationDate = publication.PublicationDate;
            }

            // Newspaper number, publication number, the nullable date and the newspaper identifier
            // are written for the procedure in one call.
            ManagerProcedureBO.UpdateMassMediaInfo(publication.ManProcId, publication.NewspaperNumber, publication.PublicationNumber, publicationDate, publication.NewspaperId);
        }

        public static void AddToLogs(Guid manprocId, Guid userId = new Guid(), ManagerProcedureRow oldRow = null)
        {
            var managerProcedure = ManagerProcedureBO.GetByManProcId(manprocId);
            // At least one row is expected here; indexing the first row throws if the table is
            // empty.
            ManagerProcedureRow manproc = managerProcedure.ManagerProcedure[0];

            // Both branches log an edit of the current row; when the previous row is supplied it
            // is passed along as well.
            if (oldRow == null)
            {
                ActionLogController.TrySaveMassMediaPublicationInfoInDB(manprocId, userId, ActionType.EditRecord, manproc);
            }
            else
            {
                ActionLogController.TrySaveMassMediaPublicationInfoInDB(manprocId, userId, ActionType.EditRecord, manproc, oldRow);
            }
        }
	}
}
