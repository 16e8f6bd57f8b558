/*
 * Turns the complaints stored as a JSON array in the row's TextValue16 into report complaint
 * objects, one per model. When a report date is given, complaints reviewed after it have their
 * outcome fields blanked.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using CreditorRegistry;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class AppealData
    {
        public static Жалоба[] Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            var jsonSerializer = new JavaScriptSerializer();
            var appealModels = jsonSerializer.Deserialize<List<ЖалобаМодель>>(manProcRow.TextValue16);
            List<Жалоба> appeals = new List<Жалоба>();
            // A null or empty list yields an empty array rather than null.
            if (appealModels != null && appealModels.Count > 0)
            {
                foreach (var appealModel in appealModels)
                {
                    bool isNewAppeal = false;
                    // An appeal counts as new only when a report date is given and its review date
                    // parses to a later time. A missing review date, or no report date, leaves
                    // every field filled.
                    if (dateReport.HasValue && !string.IsNullOrEmpty(appealModel.ДатаРассмотрения) && DateTime.Parse(appealModel.ДатаРассмотрения) > dateReport.Value)
                    {
                        isNewAppeal = true;
                    }
                    // Applicant, content, article and reviewing body are always copied; only the
                    // outcome fields depend on isNewAppeal.
                    Жалоба appeal = new Жалоба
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
                    };
                    appeals.Add(appeal);
                }
            }
            return appeals.ToArray();
        }
    }
}
