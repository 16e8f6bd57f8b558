/*
 * Drives the Kommersant publication register: it loads register rows, narrows them by manager,
 * filters and search text, and opens the media publication form for a chosen procedure. Three
 * static fields carry state between calls. OpenForm stores the manager id that GetRegisters and
 * GetByFiltersAndQuery apply. SetRegistrationProps stores the newspaper and date filters that
 * GetModel uses to prefill empty fields. OpenMassMediaForm attaches OnSaveMassMediaForm to the
 * form, which saves each publication and then either closes the dialog or reloads it with the next
 * register from the list.
 */
using GARTARO.Data.CS.RegisterInfo.BO;
using GARTARO.Data.CS.RegisterInfo.Forms;
using GARTARO.Data.CS.RegisterInfo.Models;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using Interop.Datamart;
using OBVEVO.Data;
using GALRIRIX.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.RegisterInfo.Contollers
{
    public class RegisterKommersantController
    {
        /// <summary>
        /// Set by SetRegistrationProps and read by GetModel. Being static, these keep their last
        /// values across forms until they are set again.
        /// </summary>
        private static string gazeta;
        private static DateTime publicationDate;
        /// <summary>
        /// A default Guid means no manager is selected, so no rows are removed by manager.
        /// </summary>
        private static Guid managerId;

        /// <summary>
        /// Открыть список реестра публикаций Коммерсанта
        /// </summary>
        /// <param name="userId">Id пользователя</param>
        /// <param name="managerId">Id управляющего</param>
        public static void OpenForm(Guid userId, Guid managerId = default(Guid), IWin32Window owner = null)
        {
            // Stored before loading, so GetRegisters here and later GetByFiltersAndQuery calls
            // apply this manager.
            RegisterKommersantController.managerId = managerId;
            var registers = GetRegisters();

            FormRegisterKommersant form = new FormRegisterKommersant(userId, registers);
            form.ShowDialog(owner);
        }

        /// <summary>
        /// Открыть форму публикации в СМИ
        /// </summary>
        /// <param name="manProcId">Id публикации из списка</param>
        /// <param name="list">Список гидов из которых был выбран manProcId</param>
        /// <returns></returns>
        public static MassMediaPublicationModel OpenMassMediaForm(Guid manProcId, Guid userId, 
            List<RegisterKommersantModel> list = null, IWin32Window owner = null, bool openedFromProcedureSettings = false)
        {
            // openedFromProcedureSettings skips prefilling from the stored filters. A null model
            // means nothing was found, and no form is shown.
            MassMediaPublicationModel result = GetModel(manProcId, openedFromProcedureSettings);
            if (result == null) return null;

            FormMassMediaPublication form;
            if (list == null)
            {
                form = new FormMassMediaPublication(result, userId);
            }
            else
            {
                // Only registers still missing a publication date, number or newspaper are passed
                // to the form.
                List<RegisterKommersantModel> filteredList = list
                    .Where(f => f.PublicationDate == default(DateTime) 
                        || string.IsNullOrEmpty(f.PublicationNumber) 
                        || string.IsNullOrEmpty(f.PublicationNewspaper)).ToList();

                form = new FormMassMediaPublication(result, userId, filteredList);
            }

            // The save handler is attached only while the dialog is shown and is detached once it
            // closes.
            form.OnSaveMassMedia += OnSaveMassMediaForm;

            // The statistic is sent only when the dialog closed with OK and a newspaper number was
            // entered.
            if (form.ShowDialog(owner) == DialogResult.OK && !string.IsNullOrEmpty(form.MassMediaPublicationModel.NewspaperNumber))
            {
                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, manProcId, DMStatisticSections.SaveKommersantSubmition, null);
            }

            form.OnSaveMassMedia -= OnSaveMassMediaForm;

            // Callers get the edited model on OK and null on any other close.
            if (form.DialogResult == DialogResult.OK)
            {
                return form.MassMediaPublicationModel;
            }
            return null;
        }

        /// <summary>
        /// Модель публикации в СМИ
        /// </summary>
        /// <param name="manProcId">Id публикации из списка</param>
        /// <param name="skipDefaults">Если true - не задавать значения по умолчанию</param>
        /// <returns></returns>
        private static MassMediaPublicationModel GetModel(Guid manProcId, bool skipDefaults = false)
        {
            var pubRes = MassMediaController.GetModel(manProcId);

            if (skipDefaults) return pubRes;

            if (pubRes != null)
            {
                // Only empty fields are prefilled, so a date or newspaper number already stored is
                // never replaced by filter values.
                if (pubRes.PublicationDate == default(DateTime))
                {
                    pubRes.PublicationDate = publicationDate != default(DateTime) ? publicationDate : default(DateTime);
                }

                //если нету номера газеты в бд то брать то что выбрано в фильтрах или пусто
                if (string.IsNullOrWhiteSpace(pubRes.NewspaperNumber))
                {
                    // An empty newspaper filter leaves NewspaperNumber null rather than empty.
                    pubRes.NewspaperNumber = gazeta != string.Empty ? gazeta : null;
                }
                return pubRes;
            }
            return null;
        }

        /// <summary>
        /// Задать значения фильтров
        /// </summary>
        public static void SetRegistrationProps(ParamsModel props)
        {
            // A null props or a missing FiltersParams resets both filters, so later prefills leave
            // those fields empty.
            gazeta = props?.FiltersParams != null ? props.FiltersParams.Gazete : string.Empty;
            publicationDate = props?.FiltersParams != null ? props.FiltersParams.PublicationDate : default(DateTime);
        }

        /// <summary>
        /// Срабатывает после сохранения информации в форме FormMassMediaPublication
        /// </summary>
        public static void OnSaveMassMediaForm(object sender, SaveMassMediaArgs args)
        {
            FormMassMediaPublication form = (FormMassMediaPublication)sender;

            // Each save is written immediately, before deciding whether to close or move on.
            MassMediaController.UpdatePublication(args.model);

            if (!args.isContinue)
            {
                // Setting DialogResult closes the modal form and makes OpenMassMediaForm return
                // the model.
                form.DialogResult = DialogResult.OK;
                return;
            }

            //Если это продолжается - убираем только что отправленную публикацию
            List<RegisterKommersantModel> modifiedList = args.list
                .Where(f => f.Id != args.model.ManProcId).ToList();

            // The procedure just saved is dropped and the first remaining register becomes the
            // next one to edit. isContinues tells the form whether more remain; for example, three
            // left gives true and one left gives false.
            var modifiedRegister = modifiedList[0];

            bool isContinues = modifiedList.Count > 1;
            // Prefilled from the stored filters, since skipDefaults is left false.
            MassMediaPublicationModel model = GetModel(modifiedRegister.Id);

            form.Reload(model, isContinues, modifiedList);
        }



        public static List<RegisterKommersantModel> GetRegisters()
        {
            // Loads the default register set, then keeps only the stored manager's rows when a
            // manager was chosen.
            var registers = MassiveRegisterBO.GetKommersantRegistersDefault();
            // Если выбрали конкретного управляющего
            if (managerId != default(Guid))
                registers.RemoveAll(register => register.ManagerId != managerId);
            return registers;
        }

        /// <summary>
        /// Отфильтровать по фильтрам и поисковой строке
        /// </summary>
        public static List<RegisterKommersantModel> GetByFiltersAndQuery(ParamsModel props)
        {
            // Applies the same manager narrowing as GetRegisters, after the filter query and
            // before the text search.
            var registers = MassiveRegisterBO.GetKommersantRegistersByFilters(props.FiltersParams);
            // Если выбрали конкретного управляющего
            if (managerId != default(Guid))
                registers.RemoveAll(register => register.ManagerId != managerId);
            return GetBySearchQuery(props.SearchQuery, registers);
        }

        /// <summary>
        /// Отфильтровать по строке поиска
        /// </summary>
        public static List<RegisterKommersantModel> GetBySearchQuery(string searchQuery, List<RegisterKommersantModel> list)
        {
            // A null or empty query returns the same list instance unchanged.
            if (string.IsNullOrEmpty(searchQuery)) return list;

            // && binds tighter than ||, so each null check guards only its own field. Names match
            // ignoring case, while INN and the publication number must match exactly as typed.
            return list.Where(register =>
                    register.ProcedureFullname != null && register.ProcedureFullname.ToLower().Contains(searchQuery.ToLower())
                    || register.ProcedureShortname != null && register.ProcedureShortname.ToLower().Contains(searchQuery.ToLower())
                    || register.ManagerFullname != null && register.ManagerFullname.ToLower().Contains(searchQuery.ToLower())
                    || register.INN != null && register.INN.Contains(searchQuery)
                    || register.PublicationNumber != null && register.PublicationNumber.Contains(searchQuery)
            ).ToList();
        }
    }
}
