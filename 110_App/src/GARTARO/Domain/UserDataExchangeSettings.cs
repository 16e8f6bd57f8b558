namespace GARTARO.Domain
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.DataExchange;
    
    /// <summary>
    /// A value type, so copies are independent. Changing a copy does not change the original.
    /// </summary>
    public struct CheckBoxStates
    {
        public bool isInnChecked { get; set; }

        public bool isOgrnChecked { get; set; }

        public bool isBankDetailsChecked { get; set; }
    }

    public class UserDataExchangeSettings
    {
        /// <summary>
        /// Default window for full background sync, kept as "HH:mm" text and not parsed here.
        /// </summary>
        private const string DEFAULT_BACKGROUND_START_TIME = "02:00";
        private const string DEFAULT_BACKGROUND_FINISH_TIME = "04:00";
        /// <summary>
        /// One hour in seconds (3600), the default interval for conflict-free background sync.
        /// </summary>
        private const int ONE_HOUR_SEC = 60 * 60;
        //Включать в описи проведенные расходы после проведения
        public bool IsConfirmedOutcomes { get; set; } = false;
        public bool IsUseBackground { get; set; }
        //Вести фоновую синхронизацию с ЕФРСБ только при отсутствии конфликтов
        public bool IsUseBackgroundWithoutConflict { get; set; } = true;
        //Интервал (в секундах) для фоновой синхронизации (no conflicts)
        public int BackgroundWithoutConflictInterval { get; set; } = ONE_HOUR_SEC;
        //Вести фоновую синхронизацию с ЕФРСБ
        public bool IsUseBackgroundFull { get; set; } = true;
        //Время в которое происходит полная фоновая синхронизация
        public string BackgroundFullStartTime { get; set; } = DEFAULT_BACKGROUND_START_TIME;
        /// <summary>
        /// End of the full sync window. It defaults to "04:00", two hours after the start.
        /// </summary>
        public string BackgroundFullFinishTime { get; set; } = DEFAULT_BACKGROUND_FINISH_TIME;
        //Скачивать заявок с порталов
        public bool ShouldSaveClaims { get; set; }
        //Удалять контент после синхронизации 
        public bool DeleteContentAfterSync { get; set; }
        //Путь к папке где хранится контент для синхронизации
        public string ContentSyncPath { get; set; } = string.Empty;
        //Пропустить заявки без контактов
        public bool SkipClaimsWithoutContactData { get; set; }
        //Загружать данные по судебным заседаниям
        public bool GetCourtDates { get; set; }
        //Сохранять данные по судебным документам
        public bool SaveCourtDocs { get; set; }
        /// <summary>
        /// No default is set, so this stays null unless assigned.
        /// </summary>
        public BackgroundTasksSettings BackgroundTasksSettings { get; set; }
        //Показывать предложение по оферте
        public bool HaveSeenOffertsForm { get; set; } = false;
        //Отправлять заседания в Google Calendar при синхронизации
        public bool SendCourtDatesToGoogleCalendar { get; set; } = true;
        // Скачивать сообщения
        public bool DownloadEfrsbMessage { get; set; } = true;
        // Добавлять внесения из ЕФИР в мероприятия
        public bool AddElrolorOutcomes { get; set; } = true;
        // Автоматизировать ЕФРСБ сообщения в карточке реструктуризации
        public bool AutomationEfrsbMessageInManagerProcedureProps { get; set; } = true;
        // Автоматизировать ЕФРСБ сообщения в карточке собрания кредиторов
        public bool AutomationEfrsbMessageInMeetingProps { get; set; } = true;
        // Автоматизировать ЕФРСБ сообщения в карточке кредитора в разделе Получение заявок от кредиторов
        public bool AutomationEfrsbMessageInCreditorClaimAboutReceiving { get; set; } = true;
        // Автоматизировать ЕФРСБ сообщения в карточке кредитора в разделе Включение требований
        public bool AutomationEfrsbMessageInCreditorClaimAboutInclusion { get; set; } = true;
        // Загружать данные по участию в заседании управляющего
        public bool LoadControlPersons { get; set; } = true;
        // Отправлять прием заявок на торги
        public bool SendKmForBidding { get; set; } = true;
    }

    /// <summary>
    /// Adds export consent flags on top of the user settings.
    /// </summary>
    public class DataExchangeSettingsExtended : UserDataExchangeSettings
    {
        //Отправлять данные в DataMart
        public bool DatamartAccept { get; set; }
        //Отправлять данные в Bankro.Tech
        public bool GalteNorAccept { get; set; }

        public DataExchangeSettingsExtended()
        {
        }

        /// <summary>
        /// Copies every property with the same name from the given settings by reflection,
        /// including BackgroundTasksSettings by reference. The two new flags keep their defaults. A
        /// null argument throws.
        /// </summary>
        public DataExchangeSettingsExtended(UserDataExchangeSettings settings)
        {
            var type = settings.GetType();

            foreach (var prop in this.GetType().GetProperties())
            {
                var p1 = type.GetProperty(prop.Name);

                if (p1 != null)
                {
                    // Every public property here has a setter, so SetValue works for each match. A
                    // read-only property added later would throw.
                    prop.SetValue(this, p1.GetValue(settings));
                }
            }
        }
    }
}
