namespace GARTARO.Data.CS.FA.Controllers
{
    using GARTARO.Data.CS.FA.Forms;
    using Interop.Datamart;
    using log4net;
    using Newtonsoft.Json;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using static OBVEVO.Data.ManagerProcedureDS;
    using OBVEVO.Domain.FA;
    using System;
    using System.Linq;
    using System.Windows.Forms;

    /// <summary>
    /// Класс для работы с формой FormInfoAboutFADebtorPhysical
    /// </summary>
    public class InfoAboutFADebtorPhysicalController
    {
        /// <summary>
        /// One logger is shared by all static methods of this controller.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(InfoAboutFADebtorPhysicalController));

        /// <summary>
        /// Метод для получения настроек формы, если нужно другой класс сможет передать их форме
        /// </summary>
        /// <param name="procedureId">
        /// Guid идентификатор типа процедуры
        /// </param>
        /// <returns>
        /// Настройки формы FormInfoAboutFADebtorPhysical
        /// </returns>
        public static FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting GetSettingsForForm(Guid procedureId)
        {           
            // The RI and UD procedure types get a different editing form; every other type, and an
            // unknown Guid, gets the default form.
            return new FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting()
            {
                // Если типом процедуры является РО или УД - то форма редактирования будет отличатся
                IsRIOrUD = procedureId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) || procedureId == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor),
            };
        }

        /// <summary>
        /// Метод для открытия формы и получения измененной информации, а так же сохранения ее в базу данных
        /// </summary>
        /// <param name="info">
        /// Информация о проведении ФА
        /// </param>
        /// <param name="setting">
        /// Настройки формы FormInfoAboutFADebtorPhysical
        /// </param>
        /// <param name="owner">
        /// Форма, которая вызвала этот метод
        /// </param>
        /// <returns>
        /// Информация о проведении ФА, если нажата кнопка Сохранить, null, если нажата кнопка Отмена
        /// </returns>
        public static InfoAboutFADebtorPhysicalModel OpenForm(InfoAboutFADebtorPhysicalModel info, FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting setting = null, IWin32Window owner = null)
        {
            using (var form = new FormInfoAboutFADebtorPhysical(info, setting))
            {
                // Only OK counts as saving. Closing the window or cancelling returns null.
                form.ShowDialog(owner);
                if (form.DialogResult == DialogResult.OK)
                {
                    return form.GetFAInfo;
                }
                return null;
            }
        }

        /// <summary>
        /// Метод для сохранения информации о ФА в базу данных
        /// </summary>
        /// <param name="manProcId">
        /// У physical процедуры ManprocId идентичен aucguid из Procedures
        /// </param>
        /// <param name="info">
        /// Информация о проведении ФА
        /// </param>
        public static void SaveDataInDB(Guid manProcId, InfoAboutFADebtorPhysicalModel info)
        {
            GARTARO.Data.CS.ManagerProcedure.BO.ManagerProcedureBO.UpdateFAInfoPhysical(manProcId, info);
        }

        /// <summary>
        /// Метод для открытия формы с сохранением информации в базу данных
        /// </summary>
        /// <param name="manProcId">
        /// У physical процедуры ManprocId идентичен aucguid из Procedures
        /// </param>
        /// <param name="info">
        /// Информация о проведении ФА
        /// </param>
        /// <param name="setting">
        /// Настройки формы FormInfoAboutFADebtorPhysical
        /// </param>
        /// <param name="owner">
        /// Форма, которая вызвала этот метод
        /// </param>
        /// <returns>
        /// Информация о проведении ФА, если нажата кнопка Сохранить, null, если нажата кнопка Отмена
        /// </returns>
        public static InfoAboutFADebtorPhysicalModel OpenFormWithSavingInDB(Guid manProcId, InfoAboutFADebtorPhysicalModel info, FormInfoAboutFADebtorPhysical.FormInfoAboutFADebtorPhysicalSetting setting = null, IWin32Window owner = null)
        {
            // Nothing is written and no statistics are sent unless the user confirmed the dialog.
            InfoAboutFADebtorPhysicalModel resultInfo = OpenForm(info, setting, owner);

            // Если пользователь нажал кнопку Сохранить
            if (resultInfo != null)
            {
                #region Отправка статистики
                // A null setting is counted under the BK/IP section, the same as a setting with
                // IsRIOrUD false.
                if (setting != null && setting.IsRIOrUD)
                {
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, manProcId, DMStatisticSections.InfoAboutFADebtorPhysical_RIOrUD);
                }
                else
                {
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, manProcId, DMStatisticSections.InfoAboutFADebtorPhysical_BKOrIP);
                }
                #endregion

                // Statistics are sent before saving, so a failing save still leaves the usage
                // recorded.
                SaveDataInDB(manProcId, resultInfo);
            }

            return resultInfo;
        }

        /// <summary>
        /// Метод для получения информации о ФА, которая например будет в новой процедуре
        /// </summary>
        /// <returns>
        /// Информация о проведении ФА
        /// </returns>
        public static InfoAboutFADebtorPhysicalModel GetDefaultFAInfo()
        {
            // A new model is created on each call, so callers can change the result without
            // affecting others.
            return new InfoAboutFADebtorPhysicalModel();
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
        public static InfoAboutFADebtorPhysicalModel GetInfoByManProcOrDefault(ManagerProcedureRow manProcRow)
        {
            InfoAboutFADebtorPhysicalModel result = null;

            // Covers both a missing row and a NULL column. In either case the default model is
            // returned.
            if (manProcRow != null && !manProcRow.Isfinanaliz_conducting_infoNull())
            {
                result = TryParseFromJsonOrGetDefaultFAInfo(manProcRow.finanaliz_conducting_info);
            }

            // возможно ошибка при разборе поля finanaliz_conducting_info и result = null
            return result ?? GetDefaultFAInfo();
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
        public static InfoAboutFADebtorPhysicalModel GetInfoByManProcOrDefault(Guid manProcId)
        {
            // The empty Guid returns the default model without querying the database.
            if (manProcId == default(Guid))
            {
                return GetDefaultFAInfo();
            }
            // When no row is found, FirstOrDefault gives null, which the overload turns into the
            // default model.
            return GetInfoByManProcOrDefault(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault());
        }

        /// <summary>
        /// Метод для получения по умолчанию текста вывода о ходатайствовании
        /// </summary>
        /// <returns>
        /// Возвращает коллекцию из 3 элементов. 
        /// Первый из них - пустая строка, потому что ComboBox выбирается по идентификатору, а первый пункт имеет Id = 0
        /// </returns>
        public static string[] GetDefaultTypeTextForInfoAboutRestoringDebtor()
        {
            // Index 0 is an empty string because the ComboBox selects by id and the first item has
            // id 0. Indexed by Восстановить: 1 (Возможно) means "possible" and 2 (Невозможно) "impossible".
            return new string[] { "", "Восстановить платежеспособность должника возможно", "Восстановить платежеспособность должника невозможно" };
        }

        /// <summary>
        /// Метод для получения по умолчанию текста вывода о достаточности средств для покрытие судебных расходов и расходов на выплату вознаграждения финансового управляющего
        /// </summary>
        /// <returns>
        /// Возвращает коллекцию из 3 элементов. 
        /// Первый из них - пустая строка, потому что ComboBox выбирается по идентификатору, а первый пункт имеет Id = 0
        /// </returns>
        public static string[] GetDefaultTypeTextForInfoSufficiencyCoverPayingRemunerationAU()
        {
            // Index 0 is empty for the same ComboBox reason. Index 1 means "sufficient" and index
            // 2 means "insufficient".
            return new string[] { "", "Имущества должника для покрытия судебных расходов и расходов на выплату вознаграждения финансовому управляющему достаточно", "Имущества должника для покрытия судебных расходов и расходов на выплату вознаграждения финансовому управляющему недостаточно" };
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
        public static InfoAboutFADebtorPhysicalModel TryParseFromJsonOrGetDefaultFAInfo(string jsonInfo)
        {
            try
            {
                // Null or empty text gives the default model without calling the parser.
                if (string.IsNullOrEmpty(jsonInfo))
                {
                    return GetDefaultFAInfo();
                }
                return JsonConvert.DeserializeObject<InfoAboutFADebtorPhysicalModel>(jsonInfo);
            }
            catch (Exception ex)
            {
                // Malformed JSON is logged and replaced by defaults, so a broken stored value
                // never stops the form from opening.
                _log.Error("Произошла ошибка при получении сведений о проведении ФА из json", ex);
                return GetDefaultFAInfo();
            }
        }
    }
}
