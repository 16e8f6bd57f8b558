using System;

namespace GARTARO.License
{
    /// <summary>
    /// Лицензия
    /// </summary>
    public class License
    {
        public string LicenseId { get; internal set; }

        /// <summary>
        /// Дата лицензии от
        /// </summary>
        public DateTime LicenseDateStart { get; internal set; }

        /// <summary>
        /// Дата лицензии до
        /// </summary>
        public DateTime LicenseDateFinish { get; internal set; }

        /// <summary>
        /// Номер контракта
        /// </summary>
        public string ContractNumber { get; internal set; }

        /// <summary>
        /// Версия
        /// </summary>
        public string Version { get; internal set; }

        /// <summary>
        /// Выпуск
        /// </summary>
        public string Edition { get; internal set; }
        
        /// <summary>
        /// Конец пользования поддержкой
        /// </summary>
        public DateTime? SupportFinishDate { get; internal set; }

        /// <summary>
        /// Конец пробного периода
        /// </summary>
        public DateTime? TrialFinishDate { get; internal set; }

        /// <summary>
        /// Конец подписки Пробили
        /// </summary>
        public DateTime? MimelioFinishDate { get; internal set; }

        /// <summary>
        /// Конец подписки GARTARO
        /// </summary>
        public DateTime? GartaroSubscriptionFinishDate { get; internal set; }

        /// <summary>
        /// Доступное кол-во терминалов
        /// </summary>
        public int TerminalsCount { get; internal set; }

        /// <summary>
        /// Доступное кол-во должников
        /// </summary>
        public int MaxDebtors { get; internal set; }

        /// <summary>
        /// Доступное количество менеджеров
        /// </summary>
        public int MaxManagers { get; internal set; }

        /// <summary>
        /// Имя ПК
        /// </summary>
        public string PCName { get; internal set; }

        /// <summary>
        /// MAC-адрес
        /// </summary>
        public string MAC { get; internal set; }

        /// <summary>
        /// Идентификатор процессора
        /// </summary>
        public string ProcessorId { get; internal set; }
                
        /// <summary>
        /// Серийный номер жесткого диска
        /// </summary>
        public string UniqueDriveId { get; internal set; }

        /// <summary>
        /// Заблокирована
        /// </summary>
        public bool IsBlocked { get; internal set; }

        /// <summary>
        /// Проверка на действительность основной лицензии
        /// </summary>
        /// <param name="nowDate">Дата для проверки(по умолчанию DateTime.NUW)</param>
        /// <returns></returns>
        public bool IsLicenseActive(DateTime? nowDate = new DateTime?())
        {
            return this.IsDateActive(LicenseDateFinish, nowDate);
        }

        /// <summary>
        /// Проверка на действительность тестового срока лицензии
        /// </summary>
        /// <param name="nowDate">Дата для проверки(по умолчанию DateTime.NUW)</param>
        /// <returns></returns>
        public bool IsTrialActive(DateTime? nowDate = new DateTime?())
        {
            return this.IsDateActive(TrialFinishDate, nowDate);
        }

        /// <summary>
        /// Проверка на действительность лицензии подписки Пробили
        /// </summary>
        /// <param name="nowDate">Дата для проверки(по умолчанию DateTime.NUW)</param>
        /// <returns></returns>
        public bool IsMimelioSubscriptionActive(DateTime? nowDate = new DateTime?())
        {
            return this.IsDateActive(MimelioFinishDate, nowDate);
        }

        /// <summary>
        /// Проверка на действительность лицензии подписки GARTARO
        /// </summary>
        /// <param name="nowDate">Дата для проверки(по умолчанию DateTime.NUW)</param>
        /// <returns></returns>
        public bool IsGartaroSubscriptionActive(DateTime? nowDate = new DateTime?())
        {
            return this.IsDateActive(GartaroSubscriptionFinishDate, nowDate);
        }

        /// <summary>
        /// Проверка на действительность лицензии поддержки
        /// </summary>
        /// <param name="nowDate">Дата для проверки(по умолчанию DateTime.NUW)</param>
        /// <returns></returns>
        public bool IsSupportActive(DateTime? nowDate = new DateTime?())
        {
            return this.IsDateActive(SupportFinishDate, nowDate);
        }

        private bool IsDateActive(DateTime? endDate, DateTime? nowDate)
        {
            if (!endDate.HasValue)
                return false;

            if (!nowDate.HasValue)
                return endDate.Value.Date >= DateTime.Now.Date;

            return endDate.Value.Date >= nowDate.Value.Date;
        }
    }
}
