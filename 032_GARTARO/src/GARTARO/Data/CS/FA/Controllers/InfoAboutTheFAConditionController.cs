namespace GARTARO.Data.CS.FA.Controllers
{
    using GARTARO.Data.CS.FA.Forms;
    using GARTARO.PersonalProperty.Core;
    using Interop.Datamart;
    using log4net;
    using Newtonsoft.Json;
    using OBVEVO.Common;
    using OBVEVO.Data.BO;
    using OBVEVO.Domain.FA;
    using OBVEVO.Data;
    using static OBVEVO.Data.ManagerProcedureDS;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Forms;
    using System.Text;

    /// <summary>
    /// Класс для работы с формой FormInfoAboutTheFACondition
    /// </summary>
    public class InfoAboutTheFAConditionController
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(InfoAboutTheFAConditionController));

        /// <summary>
        /// Only Bankruptcy is treated as RD. For it, the full form depends on the
        /// ATypicalManagerReportFormRD user setting. All other procedure types always get the full
        /// form.
        /// </summary>
        private static GARTARO.Data.CS.FA.Forms.FormInfoAboutTheFACondition.FormInfoAboutTheFAConditionSetting GetDefaultSettings(Guid procedureId)
        {
            var result = new GARTARO.Data.CS.FA.Forms.FormInfoAboutTheFACondition.FormInfoAboutTheFAConditionSetting();

            if (procedureId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring))
            {
                result.IsRD = true;
                result.IsFullForm = Settings.Instance.ATypicalManagerReportFormRD;
            }
            else
            {
                result.IsRD = false;
                result.IsFullForm = true;
            }

            return result;
        }

        /// <summary>
        /// Метод для открытия формы и получения измененной информации
        /// </summary>
        /// <param name="manProcId">
        /// У physical процедуры ManprocId идентичен aucguid из Procedures
        /// </param>
        /// <param name="procedureId">
        /// Guid идентификатор типа процедуры
        /// </param>
        /// <param name="info">
        /// Информация о проведении финансового анализа
        /// </param>
        /// <param name="owner">
        /// Форма, которая вызвала этот метод
        /// </param>
        /// <returns>
        /// Информация о проведении ФА, если нажата кнопка Сохранить, null, если нажата кнопка Отмена
        /// </returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel OpenForm(Guid manProcId, Guid procedureId, InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel info, 
            IWin32Window owner = null)
        {
            using (var form = new FormInfoAboutTheFACondition(manProcId, info, GetDefaultSettings(procedureId)))
            {
                form.ShowDialog(owner);
                if (form.DialogResult == DialogResult.OK)
                {
                    // Statistics are sent as soon as the user confirms, inside OpenForm. Callers
                    // that save separately still report the usage even if they never save.
                    if (form.FormSettings.IsRD)
                        DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.InfoAboutTheFACondition_RD);
                    else
                        DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.InfoAboutTheFACondition_BK);

                    // Read after the dialog has closed, before the using block disposes the form.
                    return form.GetFAInfo;
                }
                return null;
            }
        }

        /// <summary>
        /// Метод для открытия формы с сохранением информации в базу данных
        /// </summary>
        /// <param name="manProcId">
        /// У physical процедуры ManprocId идентичен aucguid из Procedures
        /// </param>
        /// <param name="procedureId">
        /// Guid идентификатор типа процедуры
        /// </param>
        /// <param name="info">
        /// Информация о проведении ФА
        /// </param>
        /// <param name="owner">Форма, которая вызвала этот метод</param>
        /// <returns>Информация о проведении ФА, если нажата кнопка Сохранить, null, если нажата кнопка Отмена</returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel OpenFormWithSavingInDB(Guid manProcId, Guid procedureId,  
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel info, IWin32Window owner = null)
        {
            // Saving happens only after OK, because OpenForm returns null on cancel.
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel resultInfo = OpenForm(manProcId, procedureId, info, owner);

            // Если пользователь нажал кнопку Сохранить
            if (resultInfo != null)
            {
                SaveDataInDB(manProcId, resultInfo);
            }

            return resultInfo;
        }

        /// <summary>
        /// Метод для сохранения информации о ФА в базу данных
        /// </summary>
        /// <param name="manProcId">
        /// ИД должника (дело о банкротстве, субсидиарная ответственность)
        /// </param>
        /// <param name="info">
        /// Информация о проведении ФА
        /// </param>
        public static void SaveDataInDB(Guid manProcId, InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel info)
        {
            GARTARO.Data.CS.ManagerProcedure.BO.ManagerProcedureBO.UpdateFAInfo(manProcId, info);
        }

        /// <summary>
        /// Метод для получения информации о ФА, которая например будет в новой процедуре
        /// </summary>
        /// <returns>
        /// Информация о проведении ФА
        /// </returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel GetDefaultFAInfo()
        {
            // The defaults prefill three text fields with wording that points to an appendix. This
            // is how a new procedure starts.
            return new InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel
            {
                FinancialAnalysis = { Info = @"Результаты финансового анализа представлены в приложении" },
                AnalysisСompleted = { Info = @"Результаты анализа представлены в приложении" },
                IdentifyingSignsFictitiousBankruptcy = { Info = @"Результаты проверки представлены в приложении" },
            };
        }

        /// <summary>
        /// Метод для получения информации о ФА из таблицы ManagerProcedure по ManagerProcedureId, или по умолчанию
        /// </summary>
        /// <param name="manProcId">
        /// ManagerProcedureId, у physical процедуры он идентичен aucguid из Procedures
        /// </param>
        /// <returns>
        /// Информация о проведении ФА
        /// </returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel GetInfoByManProcOrDefault(Guid manProcId)
        {
            ManagerProcedureRow row = null;
            // No row leaves row null, and the overload then returns the default model.
            ManagerProcedureDS ds = ManagerProcedureBO.GetByManProcId(manProcId);

            if (ds.ManagerProcedure.Any())
            {
                row = ds.ManagerProcedure.First();
            }
            return GetInfoByManProcOrDefault(row);
        }

        /// <summary>
        /// Метод для получения информации о ФА из таблицы ManagerProcedure или по умолчанию
        /// </summary>
        /// <param name="manProcRow">
        /// Запись из таблицы ManagerProcedure
        /// </param>
        /// <returns>
        /// Информация о проведении ФА
        /// </returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel GetInfoByManProcOrDefault(ManagerProcedureRow manProcRow)
        {
            // Starts from defaults, so a missing row or missing JSON still gives prefilled texts.
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel result = GetDefaultFAInfo();

            if (manProcRow != null)
            {
                if (!manProcRow.Isfinanaliz_conducting_infoNull())
                {
                    result = TryParseFromJsonOrGetDefaultFAInfo(manProcRow.finanaliz_conducting_info);
                }

                // The separate inventory_data and estimate_data columns override whatever the JSON
                // held for these two properties.
                if (!manProcRow.Isinventory_dataNull())
                {
                    result.InventoryProperty = manProcRow.inventory_data;
                }

                if (!manProcRow.Isestimate_dataNull())
                {
                    result.PropertyValuation = manProcRow.estimate_data;
                }
            }

            return result;
        }

        /// <summary>
        /// Метод для безопасной десериализации из json в модель
        /// </summary>
        /// <param name="jsonInfo">
        /// Строка в формате json, содержащая информацию о проведении ФА
        /// </param>
        /// <returns>
        /// Информация о проведении ФА
        /// </returns>
        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel TryParseFromJsonOrGetDefaultFAInfo(string jsonInfo)
        {
            try
            {
                if (string.IsNullOrEmpty(jsonInfo))
                {
                    return GetDefaultFAInfo();
                }
                return JsonConvert.DeserializeObject<InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel>(jsonInfo);
            }
            catch
            {
                return GetDefaultFAInfo();
            }
        }

        /// <summary>
        /// Returns 0 for items that are excluded, off-balance or have no permanent price. Such
        /// items are then left out of the total and out of the group list.
        /// </summary>
        private static decimal GetBookValueItemList(ItemListDS.ItemListRow row)
        {
            if (row.item_exclude || !row.at_balance || row.Isprice_permanentNull())
                return 0;

            DBCommon.SystemItemGroups itemGroup = DBCommon.GetItemGroup(row.group_id);
            // Если группа не найдена среди системных смотрим наверх по дереву.
            if (itemGroup == DBCommon.SystemItemGroups.None)
            {
                // Only one level is walked up. If the parent is not a system group either, the
                // item stays Null and counts as 0.
                ItemGroupDS itemGroupDS = ItemGroupBO.GetById(row.group_id);
                if (itemGroupDS.ItemGroup.Any())
                {
                    itemGroup = DBCommon.GetItemGroup(itemGroupDS.ItemGroup[0].parent_group_id);
                }
            }

            switch (itemGroup)
            {
                case DBCommon.SystemItemGroups.None:
                case DBCommon.SystemItemGroups.CargoDDS:
                case DBCommon.SystemItemGroups.InvestmensPropertyDDS:
                    // Данные объекты не учитываются при финансовом анализе
                    return 0;
                default:
                    decimal result;
                    // The price goes through ToString and back, using the current culture. If
                    // parsing fails, result stays 0.
                    decimal.TryParse(row.price_permanent.ToString(), out result);
                    return result;
            }
        }

        /// <summary>
        /// Метод для получения стоимости объектов из имущества физических лиц
        /// </summary>
        /// <param name="personalPropertyRow">
        /// Запись из таблицы ItemList
        /// </param>
        /// <returns>
        /// Стоимость объекта
        /// </returns>
        private static decimal GetValueOfPhysicalPropertyItem(ItemListDS.ItemListRow personalPropertyRow)
        {
            // Any failure, such as malformed JSON, is logged and gives 0 for that item, so one bad
            // item does not block the whole total.
            try
            {
                if (personalPropertyRow.item_exclude)
                {
                    return 0;
                }

                // Если группа объекта - недвижимое имущество
                if (personalPropertyRow.group_id == PersonalPropertyGroupsHelper.IMMOVABLE_GROUP)
                {
                    var immovableItem = Newtonsoft.Json.JsonConvert.
                        DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.ImmovableItem>(personalPropertyRow.json);

                    if (immovableItem.IsExcluded)
                    {
                        return 0;
                    }
                    decimal result;
                    // Price is a string. Text that cannot be parsed in the current culture counts
                    // as 0.
                    decimal.TryParse(immovableItem.Price, out result);
                    return result;
                }

                // Если группа объекта - движимое имущество
                if (personalPropertyRow.group_id == PersonalPropertyGroupsHelper.MOVABLE_GROUP)
                {
                    var movableItem = Newtonsoft.Json.JsonConvert.
                        DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.MovableItem>(personalPropertyRow.json);

                    if (movableItem.IsExcluded)
                    {
                        return 0;
                    }
                    decimal result;
                    decimal.TryParse(movableItem.Price, out result);
                    return result;
                }

                if (personalPropertyRow.group_id == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                {
                    var debtorsDebtItem = Newtonsoft.Json.JsonConvert.
                        DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.DebtorsDebtItem>(personalPropertyRow.json);

                    if (debtorsDebtItem.IsExcluded)
                    {
                        return 0;
                    }
                    decimal result;
                    decimal.TryParse(debtorsDebtItem.Price, out result);
                    return result;
                }

                // Items in any other group are not part of the book value.
                return 0;
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении суммы объекта ИГ для балансовой стоимости ФА", ex);
                return 0;
            }
        }

        /// <summary>
        /// Метод для получения балансовой стоимости имущества (ИГ) для Вывода о имуществе должника для покрытие судебных расходов (заполнении поля "Balance value property")
        /// </summary>
        /// <param name="manProcId">
        /// ИД должника (дело о банкротстве, субсидиарная ответственность)
        /// </param>
        /// <returns>
        /// Общая сумма имущества или null, если отмена в случае некорректных данных
        /// </returns>
        public static decimal? GetBookValuePropertyAndShowAlert(Guid manProcId, IWin32Window owner = null)
        {
            // Nullable only so that null can be returned when the user cancels. The sum itself
            // starts at 0 and is never null before the prompt.
            decimal? resultSum = 0;
            // A HashSet lists each group name once, even when many items share it.
            HashSet<string> names = new HashSet<string>();

            foreach (ItemListDS.ItemListRow row in ItemListBO.GetByFilter(manProcId).ItemList)
            {
                decimal value = GetBookValueItemList(row);
                // Zero and negative values are skipped and leave no group name in the message.
                if (value > 0)
                {
                    names.Add(row.g_name);
                    resultSum += value;
                }
            }

            foreach (ItemListDS.ItemListRow row in ItemListBO.GetByManprocIdAndisPersonal(manProcId).ItemList)
            {
                decimal value = GetValueOfPhysicalPropertyItem(row);
                if (value > 0)
                {
                    names.Add(row.g_name);
                    resultSum += value;
                }
            }

            // дебиторы имущества
            foreach (DeptorsDebtDS.DeptorsDebtRow itemRow in DeptorDebtsBO.GetByManProcId(manProcId).DeptorsDebt)
            {
                // если запись исключена либо суммы нет - пропускаем
                if (itemRow.item_exclude || itemRow.IsSummNull()) continue;

                // преобразуем рубли в decimal
                decimal.TryParse(itemRow.Summ.ToString(), out decimal valueOfItem);

                // если сумма больше нуля - добавляем как с дебиторкой
                if (valueOfItem > 0)
                {
                    // All debtor debts appear under one label, however many records add to the
                    // sum.
                    names.Add("Дебиторская задолженность");
                    resultSum += valueOfItem;
                }
            }

            // информируем пользователя
            var sb = new StringBuilder();
            sb.AppendFormat("Общая сумма стоимости объектов для групп \"{0}\"", string.Join("\", \"", names));
            // Example: 1234567.5 is shown as 1,234,567.50 with the current culture's separators.
            sb.AppendFormat(" составила {0:#,#0.00} руб.", resultSum);
            // The total is returned only after the user confirms it. Cancel returns null, and
            // callers must then leave the field unchanged.
            if (!Alert.OkCancel(owner, sb.ToString()))
            {
                return null;
            }

            return resultSum;
        }
    }
}
