/*
 * Serves the restructuring plan editing UI for one procedure. It opens the measure edit dialog,
 * asks yes/no questions, adds or removes measures in a plan content object and writes the whole
 * plan back as JSON. Every change serializes the full content and overwrites the procedure's
 * restructuring_plan_json through ManagerProcedureBO, so the caller's content object is what gets
 * saved. The connection is used only for sending statistics.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using GARTARO.ReportPreviewPersonal.Report.Forms;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using Datamart = Interop.Datamart;


namespace GARTARO.ReportPreviewPersonal.Report.Controllers
{
    public class RestructuringPlanController
    {
        private Guid manProcId;
        private IDbConnection _conn;

        public RestructuringPlanController(Guid manProcId, IDbConnection conn)
        {
            this.manProcId = manProcId;
            _conn = conn;
        }

        #region Работа с формой редактирования

        /// <summary>
        /// Returns the edited measure on OK and null on any other result; the measure is read
        /// before the form is disposed.
        /// </summary>
        public static Measure OpenMeasureEditForm(Measure measure, IWin32Window owner = null)
        {
            Measure result = null;
            using (var form = new FormMeasureEdit(measure))
            {
                if (form.ShowDialog(owner) == DialogResult.OK)
                {
                    result = form.GetMeasure;
                }
            }

            return result;
        }
        #endregion

        #region Сообщения

        public static bool ShowAlertYesNo(string message, IWin32Window owner = null)
        {
            return Alert.YesNo(owner, message);
        }

        #endregion

        #region Операции с мерами

        public void AddOrUpdateMeasure(Measure measure, RestructuringPlanContent content)
        {
            if (measure == null)
                return;

            if (content.Measures == null) content.Measures = new System.Collections.Generic.List<Measure>();

            // When a measure with the same Id is already listed, the list is left as is, so the
            // saved JSON carries whatever changes were made to that listed object.
            var result = content.Measures.FirstOrDefault(x => x.Id.Equals(measure.Id));
            if (result == null)
            {
                content.Measures.Add(measure);
            }

            var fields = JsonConvert.SerializeObject(content);
            SaveMeasureChanges(fields);
        }

        public void DeleteMeasure(Guid measureId, RestructuringPlanContent content)
        {
            // The plan is saved even when no measure matched the id; Measures must not be null
            // here.
            content.Measures.RemoveAll(x => x.Id.Equals(measureId));
            var fields = JsonConvert.SerializeObject(content);
            SaveMeasureChanges(fields);
        }

        #endregion

        #region Статистика

        public void SendStatisticToDatamart(Datamart::DMStatisticSections statisticNumber)
        {
            Datamart::DMStatisticSender.Instance.SendStatisticByManprocId(_conn, manProcId, statisticNumber);
        }

        #endregion

        #region Работа с БД

        /// <summary>
        /// Сохраняет план реструктуризации в БД
        /// </summary>
        /// <param name="plan">План реструктуризации</param>
        internal void SaveContent(RestructuringPlanContent plan)
        {
            var fields = JsonConvert.SerializeObject(plan);
            SaveMeasureChanges(fields);
        }

        /// <summary>
        /// Сохраняет JSON с планом реструктуризации в БД
        /// </summary>
        /// <param name="fields">План реструктуризации в формате JSON</param>
        private void SaveMeasureChanges(string fields)
        {
            // Loads the procedure afresh and overwrites the JSON on its first row, so at least one
            // row must exist.
            var manProc = ManagerProcedureBO.GetByManProcId(manProcId);
            manProc.ManagerProcedure[0].restructuring_plan_json = fields;
            ManagerProcedureBO.Update(manProc);
        }
        #endregion
    }
}
