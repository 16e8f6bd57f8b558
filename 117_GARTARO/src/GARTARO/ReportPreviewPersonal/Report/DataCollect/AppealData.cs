/*
 * Turns the appeals stored as JSON text in a manager procedure row into Жалоба entries for the
 * report. Each deserialized ЖалобаМодель maps one to one onto a Жалоба, with the review
 * organization, date and decision grouped into a nested РассмотревшаяОрганизация. The results come
 * back in the order of the JSON list.
 */
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public class AppealData
    {
        /// <summary>
        /// Собирает список жалоб для отчета
        /// </summary>
        /// <param name="manProcRow">Ряд таблицы ManagerProcedure</param>
        public static Жалоба[] Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, System.DateTime? dateReport = null)
        {
            var appealsStr = manProcRow.appeals;
            // The JSON text null deserializes to a null list, which the check below turns into an
            // empty result.
            var appealModelList = Newtonsoft.Json.JsonConvert.DeserializeObject<List<ЖалобаМодель>>(appealsStr);
            var result = new List<Жалоба>();
            if (appealModelList != null && appealModelList.Count > 0)
            {
                foreach (var mod in appealModelList)
                {
                    // Values are copied unchanged, with no conversion or validation.
                    var appealData = new Жалоба()
                    {
                        Документ_по_итогам = mod.НомерДокументаПоИтогам,
                        Заявитель = mod.СведенияОЗаявителе,
                        Содержание = mod.СодержаниеЖалобы,
                        Квалификация = mod.Статья,
                        Рассмотрение = new РассмотревшаяОрганизация()
                        {
                            Организация = mod.СведенияОРассмотрении,
                            Дата = mod.ДатаРассмотрения,
                            Решение = mod.ПриятоеРешение
                        },
                        Сведения_о_пересмотре = mod.СведенияОПересмотре,
                        Дата_поступления_жалобы = mod.ДатаПоступленияЖалобы
                    };
                    result.Add(appealData);
                }
            }
            // Returns an empty array, never null, when there are no appeals.
            return result.ToArray();
        }
    }
}
