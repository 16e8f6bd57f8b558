using Newtonsoft.Json;

using OBVEVO.Data;

using System;

namespace Classifiers
{
    /// <summary>
    /// Класс преобразования настроек сообщений ЕФРСБ из JSON
    /// </summary>
    class MessageSettingsFactory
    {
        public static log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(MessageSettingsFactory));

        /// <summary>
        /// Создание настроек сообщений ЕФРСБ по умолчанию
        /// </summary>
        public static OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo CreateDefaultSettings()
        {
            // A new instance on each call, so a caller can change it without affecting others.
            return new OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo();
        }

        /// <summary>
        /// Преобразование настроек сообщений ЕФРСБ из JSON
        /// </summary>
        /// <param name="managerProcedureRow">Строка процедуры управляющего</param>
        public static OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo LoadFromProcedure(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow)
        {
            // A null column and an empty string both give defaults. A whitespace-only string is
            // not treated as empty and goes to the deserializer.
            if (managerProcedureRow.Isefrsb_message_settings_jsonNull() || string.IsNullOrEmpty(managerProcedureRow.efrsb_message_settings_json))
                return CreateDefaultSettings();
            else
                return DeserializeSettings(managerProcedureRow.efrsb_message_settings_json);
        }

        /// <summary>
        /// Преобразование настроек сообщений ЕФРСБ из JSON
        /// </summary>
        /// <param name="efrsbMessageSettingsJson">Настройки сообщений ЕФРСБ в формате JSON</param>
        public static OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo DeserializeSettings(string efrsbMessageSettingsJson)
        {
            OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings;

            // A parse failure is logged and replaced with defaults, so a corrupt stored value
            // never stops message generation. The exception does not reach the caller.
            try
            {
                settings = JsonConvert.DeserializeObject<OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo>(efrsbMessageSettingsJson);
            }
            catch (Exception ex)
            {
                Logger.Error("Произошла ошибка при преобразовании настроект сообщения ЕФРСБ из json", ex);
                settings = CreateDefaultSettings();
            }

            return settings;
        }
    }
}
