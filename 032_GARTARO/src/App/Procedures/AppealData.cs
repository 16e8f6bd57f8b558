using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data;

namespace App.Procedures
{
    /// <summary>
    /// The complaints about the manager's actions (Жалобы_На_Действия_АУ), from the JSON list the
    /// procedure row keeps in ManagerProcedure.appeals.
    /// </summary>
    internal class AppealData
    {
        /// <summary>
        /// A null or empty list gives an empty array; malformed JSON throws.
        /// </summary>
        public static Жалоба[] Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            var jsonSerializer = new JavaScriptSerializer();
            var appealModels = Newtonsoft.Json.JsonConvert.DeserializeObject<List<ЖалобаМодель>>(manProcRow.IsappealsNull() ? "null" : manProcRow.appeals);
            List<Жалоба> appeals = new List<Жалоба>();
            if (appealModels != null && appealModels.Count > 0)
            {
                foreach (var appealModel in appealModels)
                {
                    // A complaint reviewed after dateReport is reported as still pending: its review
                    // date, decision, outcome document and revision details are blanked.
                    bool isNewAppeal = dateReport.HasValue && !string.IsNullOrEmpty(appealModel.ДатаРассмотрения)
                        && DateTime.Parse(appealModel.ДатаРассмотрения) > dateReport.Value;
                    appeals.Add(new Жалоба
                    {
                        Документ_по_итогам = !isNewAppeal ? appealModel.НомерДокументаПоИтогам : string.Empty,
                        Заявитель = appealModel.СведенияОЗаявителе,
                        Содержание = appealModel.СодержаниеЖалобы,
                        Квалификация = appealModel.Статья,
                        Рассмотрение = new РассмотревшаяОрганизация
                        {
                            Организация = appealModel.СведенияОРассмотрении,
                            Дата = !isNewAppeal ? appealModel.ДатаРассмотрения : string.Empty,
                            Решение = !isNewAppeal ? appealModel.ПриятоеРешение : string.Empty
                        },
                        Сведения_о_пересмотре = !isNewAppeal ? appealModel.СведенияОПересмотре : string.Empty
                    });
                }
            }
            return appeals.ToArray();
        }
    }
}
