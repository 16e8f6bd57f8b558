using GARTARO.Data.CS.ManagerProcedure.BO;
using GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Forms;
using GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Model;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ManagerProcedure.SuggestionsVU.Controllers
{
    public class SuggestionController
    {
        /// <summary>
        /// Открывает модальную форму. В БД ничего не сохраняется.
        /// </summary>
        /// <param name="manProcId">id текущей процедуры</param>
        /// <param name="suggestionDS">Датасет предожений на ВУ из справочника</param>
        /// <param name="owner">Родительская форма</param>
        /// <returns>Выбранное или новое предложение</returns>
        public static SuggestionVUModel OpenForm(Guid manProcId, SuggestionDS suggestionDS, IWin32Window owner = null)
        {
            // The form is disposed when the block ends, but SelectedSuggestion is read inside it,
            // so the returned model stays valid.
            using (FormSuggestionVU form = new FormSuggestionVU(manProcId, suggestionDS))
            {
                form.ShowDialog(owner);
                if (form.DialogResult == DialogResult.OK)
                {
                    // Statistics are sent only when the user confirms with OK, never on cancel.
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, manProcId, DMStatisticSections.Предложение_ВУ);
                    return form.SelectedSuggestion;
                }
                return null;
            }
        }   

        /// <summary>
        /// Открывает модальную форму и, если новая запись, сохраняет новое предложение в БД в таблицу истчоников.
        /// </summary>
        /// <param name="manProcId">id текущей процедуры</param>
        /// <param name="suggestionDS">Датасет предожений на ВУ из справочника</param>
        /// <param name="owner">Родительская форма</param>
        /// <returns>Выбранное или новое предложение</returns>
        public static SuggestionVUModel OpenFormWithSavingInDB(Guid manProcId, SuggestionDS suggestionDS, IWin32Window owner = null)
        {
            SuggestionVUModel selected = OpenForm(manProcId, suggestionDS, owner);
            if (selected == null)
                return null;
            // The page marks an entered text as new by sending an empty Guid; only that case adds
            // a row to the directory before the text is written to the procedure.
            if (selected.SuggestionId == default(Guid)) //если новое предлложение, то сохраняем в БД
            {
                SaveInSuggestions(suggestionDS, selected);
            }
            // The procedure keeps the text, not the id; GetSelectedSuggestion later finds the
            // directory entry again by exact text match.
            SaveSuggestionInManProc(manProcId, selected.SuggestionText);
            return selected;
        }

        /// <summary>
        /// Сохранить в БД в таблицу источников
        /// </summary>
        /// <param name="suggestionDS">DataSet предложений на ВУ, Рекомендуется брать актуальный из стора</param>
        /// <param name="value">Новое предложение, сохраняется в БД</param>
        public static void SaveInSuggestions(SuggestionDS suggestionDS, SuggestionVUModel value)
        {
            // The row is attached to the table before its fields are set; SuggestionBO.Create then
            // persists the DataSet passed in, so a stale DataSet can push outdated rows with it.
            SuggestionDS.SuggestionRow row = SuggestionBO.NewSuggestionRow(suggestionDS);
            suggestionDS.Suggestion.AddSuggestionRow(row);
            row.suggestion_text = value.SuggestionText;
            row.custom = value.IsCustom;
            SuggestionBO.Create(suggestionDS);
        }

        public static void SaveSuggestionInManProc(Guid manProcId, string suggestionForReport)
        {
            GARTARO.Data.CS.ManagerProcedure.BO.ManagerProcedureBO.UpdateSuggestionInfo(manProcId, suggestionForReport);
        }

        /// <summary> Вернуть выделенное предложение </summary>
        /// <param name="manProcId"> <see cref="OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Guid)"/></param>
        /// <returns> <see cref="SuggestionVUModel"/> в формате JSON</returns>
        public static string GetSelectedSuggestion(Guid manProcId)
        {
            // The directory is reloaded from the database here rather than taken from the dialog's
            // cached DataSet, so entries saved after the form opened are also found.
            SuggestionDS selectionDS = SuggestionBO.GetAll();
            ManagerProcedureDS.ManagerProcedureRow mpr = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault();
            // Returns null (not the JSON "null") when the procedure is missing or holds no
            // proposal text.
            if (mpr is null || string.IsNullOrWhiteSpace(mpr.suggestion_report))
            {
                return null;
            }
             
            //выполняем полное сравнение текста
            SuggestionDS.SuggestionRow suggestionRow = selectionDS.Suggestion
                .Where(row => row.suggestion_text.Equals(mpr.suggestion_report))
                .FirstOrDefault();

            SuggestionVUModel suggestionVUModel = suggestionRow is null ? null : new SuggestionVUModel()
            { 
                SuggestionId = suggestionRow.id_suggestion,
                SuggestionText = suggestionRow.suggestion_text,
                IsCustom = suggestionRow.custom
            };

            return JsonConvert.SerializeObject(suggestionVUModel);
        }
    }
}
