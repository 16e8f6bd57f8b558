/*
 * Keeps the JSON content of one restructuring plan, stored in the record identified by resourceId,
 * in step with edits to its list of measures. It also offers WinForms helpers for editing a
 * measure and asking a yes/no question. Each change is serialized with Json.NET and written back
 * through SaveJson.
 */
using AmaCore;
using App.Calendar2;
using DataSync;
using Newtonsoft.Json;
using Reports2;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace App.Core
{
    public class RestructuringPlanService
    {
        private readonly Guid resourceId;
        private readonly IDbConnection connection;
        public RestructuringPlanService(Guid resourceId, IDbConnection connection)
        {
            this.resourceId = resourceId;
            this.connection = connection;
        }

        #region Для плана реорганизации
        /// <summary>
        /// A null measure is ignored and nothing is saved, and a missing Measures list is created
        /// first. When a measure with the same Id is already present, the list is left as is, but
        /// the content is still serialized and saved.
        /// </summary>
        public void AddOrUpdateMeasure(Measure plan, RestructuringPlanContent content)
        {
            var tempMeasure = plan;

            if (tempMeasure == null)
            {
                return;
            }

            if (content.Measures == null)
            {
                content.Measures = new List<Measure>();
            }

            var oldMeasure = content.Measures.FirstOrDefault(item => item.Id.Equals(tempMeasure.Id));
            if (oldMeasure == null)
            {
                content.Measures.Add(tempMeasure);
            }

            SaveJson(JsonConvert.SerializeObject(content));
        }

        public void RemoveMeasure(Guid itemId, RestructuringPlanContent content)
        {
            // Removes every measure with that Id, duplicates included, and saves even when nothing
            // matched. Measures must not be null here.
            content.Measures.RemoveAll(item => item.Id.Equals(itemId));
            SaveJson(JsonConvert.SerializeObject(content));
        }

        public void SaveRecord(DocumentCode model)
        {
            ControlPersonCache.Instance.ProcessById(connection, resourceId, model, null);
        }

        internal void SaveContent(RestructuringPlanContent content)
        {
            var strContent = JsonConvert.SerializeObject(content);
            SaveJson(strContent);
        }

        /// <summary>
        /// Сохранение контента плана реорганизации в виде json объекта в БД
        /// </summary>
        /// <param name="content"></param>
        private void SaveJson(string content)
        {
            // Loads the stored record, overwrites only the value of its first TData entry with the
            // JSON and writes the record back, so the record needs at least one TData entry.
            var data = ProcedureService.LoadByIdentifier(resourceId);
            data.TData[0].TVal = content;

            ProcedureService.UpdateBookings(data, null);
        }

        /// <summary>
        /// Открытие формы добавления и редактирования мероприятий реорганизации плана работы
        /// </summary>
        public static Measure EditMeasure(Measure measure, IWin32Window Owner = null)
        {
            // Stays null unless the dialog closes with OK, so a null return means the edit was
            // cancelled or the form was closed. The using disposes the form either way.
            Measure resultMeasure = null;

            using (var form = new MeasureEditForm(measure))
            {
                if (form.ShowDialog(Owner) == DialogResult.OK)
                {
                    resultMeasure = form.Measure;
                }
            }
            return resultMeasure;
        }

        public static bool ConfirmText(string content, IWin32Window Owner = null)
        {
            return MessageDisplay.ConfirmYesNo(Owner, content);
        }

        #endregion
    }
}
