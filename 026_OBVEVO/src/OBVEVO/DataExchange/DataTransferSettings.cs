#region using

using System;
using System.Collections.Generic;
using OBVEVO.Domain.DataExchange;

#endregion

namespace OBVEVO.DataExchange
{
    /// <summary>
    /// Настройки процедур для обмена с серверами
    /// </summary>
    public class DataTransferSettings
    {
        /// <summary>
        /// Процедуры должника
        /// </summary>
        public IEnumerable<DataTransferProcedureInfoShort> Procedures { get; set; }

        /// <summary>
        /// Сохранять ли иски (необходимо корректно заполнить секцию DataMartCreditors)
        /// </summary>
        public bool ShouldSaveClaims { get; set; }

        /// <summary>
        /// Пропускать иски без предметов иска
        /// </summary>
        public bool SkipClaimsWithoutContactData { get; set; }

        /// <summary>
        /// Синхронизировать данные с Google.Calendar
        /// </summary>
        public bool ShouldSyncWithGoogleCalendar { get; set; }

        #region Synchronization with Efrsb

        /// <summary>
        /// Загружать сообщения ЕФРСБ
        /// </summary>
        public bool DownloadEfrsbMessage { get; set; }

        /// <summary>
        /// Автоматически добавлять / удалять события по сообщениям из ЕФРСБ
        /// </summary>
        public bool AddElrolorOutcomes { get; set; }

        /// <summary>
        /// Возможно внесение изменений в подтвержденные ранее добавленные события рассмотрения
        /// </summary>
        public bool IsConfirmedOutcomes { get; set; }

        /// <summary>
        /// Автоматизация сообщения ЕФРСБ в карточке процедуры (информация об АУ, реквизиты для перечисления вознаграждений и тд.)
        /// </summary>
        public bool AutomationEfrsbMessageInManagerProcedureProps { get; set; }

        /// <summary>
        /// Автоматизация сообщения ЕФРСБ в карточке собрания
        /// </summary>
        public bool AutomationEfrsbMessageInMeetingProps { get; set; }

        /// <summary>
        /// Автоматизация сообщения ЕФРСБ при получении на конкурсных кредиторов
        /// </summary>
        public bool AutomationEfrsbMessageInCreditorClaimAboutReceiving { get; set; }

        /// <summary>
        /// Автоматизация сообщения ЕФРСБ при включении в реестр
        /// </summary>
        public bool AutomationEfrsbMessageInCreditorClaimAboutInclusion { get; set; }

        #endregion

        #region Dates handling

        /// <summary>
        /// Загружать ли назначенные судебные заседания
        /// </summary>
        public bool GetCourtDates { get; set; }

        /// <summary>
        /// Сохранять ли скачанные документы из картотеки
        /// </summary>
        public bool SaveCourtDocs { get; set; }

        #endregion

        /// <summary>
        /// Userid
        /// </summary>
        public Guid UserId { get; set; }

        /// <summary>
        /// ManagerId
        /// </summary>
        public Guid ManagerId { get; set; }

        /// <summary>
        /// Текущая версия AMA
        /// </summary>
        public String AMAVersion { get; set; }

        /// <summary>
        /// Является ли обмен автоматической операцией или запущен вручную
        /// </summary>
        public bool IsAutomatic { get; set; }

        /// <summary>
        /// Путь к файлу лога для обмена с ДМ
        /// </summary>
        public string LogFilePath { get; set; }

        /// <summary>
        /// Токен для обмена с ДМ
        /// </summary>
        public string Token { get; set; }

        /// <summary>
        /// Номер контракта для обмена с ДМ
        /// </summary>
        public string ContractNumber { get; set; }

        /// <summary>
        /// Код продукта (AMAC/ePRO/AMA/AMAP/AMADB)
        /// </summary>
        public String ProductEdition { get; set; }

        /// <summary>
        /// следует ли удалять контент после успешного обмена
        /// </summary>
        public bool DeleteContentAfterSync { get; set; }

        /// <summary>
        /// абсолютный путь к директории обмена, для этого здорового варианта обмен односторонний
        /// </summary>
        public String ContentSyncPath { get; set; }


        /// <summary>
        /// Нужно ли отправлять в ДМ данные о задолженностях должников
        /// </summary>
        public bool IsSendDebtorsDebt { get; set; }

        /// <summary>
        /// Applies to the whole run; DataTransferProcedureInfoShort has a per-procedure flag with
        /// the same name.
        /// </summary>
        public bool SendKmForBidding { get; set; }

        /// <summary>
        /// Загружать ли информацию об аффилированных заинтересованных лицах в ДМ
        /// </summary>
        public bool LoadControlPersons { get; set; }

        /// <summary>
        /// Settings for background tasks, passed along with this exchange run.
        /// </summary>
        public BackgroundTasksSettings BackgroundTasksSettings { get; set; }

    }
}
